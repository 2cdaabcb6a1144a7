''' <summary>
''' With no Inherits here, the base type comes from the XAML root, UserControl.
''' </summary>
Public Class VendorAuthorizationDetailView

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
