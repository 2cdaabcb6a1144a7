Namespace Global

    ''' <summary>A telephone number entry: digits, spaces, dashes and brackets, up to 14 characters.</summary>
    Public Class TelephoneControl
        Inherits TextBox

        Public Sub New()
            MaxLength = 14
        End Sub

        Protected Overrides Sub OnPreviewTextInput(e As TextCompositionEventArgs)
            e.Handled = Not e.Text.All(Function(c) Char.IsDigit(c) OrElse "()- ".Contains(c))
            MyBase.OnPreviewTextInput(e)
        End Sub

    End Class

End Namespace
