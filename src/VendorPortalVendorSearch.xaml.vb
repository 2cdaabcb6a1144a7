''' <summary>
''' ViewBase subclass whose constructor adds no logic beyond loading its XAML layout.
''' </summary>
Public Class VendorPortalVendorSearchView
    Inherits ViewBase

    Public Sub New()

        InitializeComponent()

    End Sub

End Class
