' A WPF user control whose constructor only loads its XAML-defined layout through
' InitializeComponent.
Imports System.Windows.Controls

Public Class AssociateCustomerServiceIssuePopupView
    Inherits UserControl

    Public Sub New()

        InitializeComponent()

    End Sub


End Class
