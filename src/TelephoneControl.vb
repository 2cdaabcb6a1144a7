''' <summary>
''' Entry of a telephone number: a text box that takes digits, spaces and the signs ( ) - + only.
''' </summary>
Public Class TelephoneControl
    Inherits TextBox

    Public Sub New()
        MaxLength = 20
        AddHandler PreviewTextInput, AddressOf OnPreviewTextInput
    End Sub

#Region "Methods"
    Private Sub OnPreviewTextInput(sender As Object, e As System.Windows.Input.TextCompositionEventArgs)
        e.Handled = Not e.Text.All(Function(c) Char.IsDigit(c) OrElse "()-+ ".Contains(c))
    End Sub
#End Region

End Class
