' Code-behind whose constructor only loads the control's XAML-defined content.
Imports System.Windows.Controls

Partial Public Class VendorAuthorizationNavigationBarGroup
    Inherits UserControl


    Public Sub New()
        InitializeComponent()

    End Sub


End Class
