Imports System.Windows.Controls

Public Partial Class UserRoleAssociationToLocationView
    Inherits UserControl

    ''' <summary>
    ''' Only loads the XAML; the panel sets no data or handlers.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
    End Sub

End Class
