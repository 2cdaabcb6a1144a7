' Code-behind that only loads the control's XAML layout.
Imports System.Windows.Controls

Partial Public Class EditDashboardLink
    Inherits UserControl

    Public Sub New()
        InitializeComponent()
    End Sub


End Class
