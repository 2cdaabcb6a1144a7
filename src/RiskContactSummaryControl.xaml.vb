' Code-behind whose constructor loads the XAML-defined content through InitializeComponent.
Imports System.Windows

Public Class RiskContactSummaryControl

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
