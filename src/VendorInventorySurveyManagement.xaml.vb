''' <summary>
''' Declares the view as a ViewBase subclass, adding no members here.
''' </summary>
Public Class VendorInventorySurveyManagement
    Inherits ViewBase
End Class
