Imports System.Windows
Imports System.Windows.Controls

''' <summary>
''' ROLES SCREEN
''' -----------
''' Interaction logic for RoleDetails.xaml
''' </summary>
Partial Public Class RoleDetails
    Inherits UserControl

    ''' <summary>
    ''' Elements declared in the XAML exist only after InitializeComponent has run.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
