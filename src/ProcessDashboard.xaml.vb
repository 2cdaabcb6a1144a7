' View based on ViewBase whose constructor only instantiates the XAML-declared layout.
Imports System.Windows

Public Partial Class ProcessDashboardView
    Inherits ViewBase

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
