''' <summary>
''' Declares a view deriving from ViewBase that adds no members of its own.
''' </summary>
Public Class FarmerMarketEBTCardIssuanceView
    Inherits ViewBase

End Class
