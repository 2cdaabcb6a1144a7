''' <summary>
''' ViewBase subclass; creating it loads the controls declared in its XAML file.
''' </summary>
Public Class VendorPortalAddUserPopupView
    Inherits ViewBase

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
