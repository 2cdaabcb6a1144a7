' Control built from XAML markup; the constructor does nothing beyond InitializeComponent.
Imports System.Windows
Imports System.Windows.Controls

Public Partial Class RiskContentControl
    Inherits UserControl

    Public Sub New()
        InitializeComponent()
    End Sub
End Class
