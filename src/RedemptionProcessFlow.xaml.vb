' ViewBase-derived view that loads its XAML content when constructed and declares a mouse-down
' handler.
Imports System.Windows

Public Partial Class RedemptionProcessFlow
    Inherits ViewBase
    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub ProcessConnector_MouseDown(sender As Object, e As MouseButtonEventArgs)

    End Sub
End Class
