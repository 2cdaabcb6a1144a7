''' <summary>
''' Declares the view as a ViewBase subclass, adding no members here.
''' </summary>
Public Class VendorInventorySurvey
    Inherits ViewBase
End Class
