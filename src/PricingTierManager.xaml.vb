''' <summary>
''' Declares a view that inherits ViewBase and adds no members.
''' </summary>
Public Class PricingTierManager
    Inherits ViewBase
End Class
