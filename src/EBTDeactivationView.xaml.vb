' Code-behind whose constructor does nothing beyond building the controls declared in XAML.
Imports System.Windows.Controls


Partial Public Class EBTDeactivationView

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
