Imports System.Windows
Imports System.Windows.Controls

''' <summary>
''' Interaction logic for RoleApprovalDenial.xaml
''' </summary>
Partial Public Class RoleApprovalDenial
    Inherits UserControl

    ''' <summary>
    ''' InitializeComponent builds the XAML tree, so it must run before any element is used.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
