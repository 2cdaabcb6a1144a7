Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' What a tooltip callout shows: the control's tooltip text and its first validation message.
    ''' </summary>
    Public Class ToolTipContent
        Inherits NotifyPropertyChangedBase

#Region "Properties"
        Public Property Text As String

        ''' <summary>The validation message, empty when the control has no error.</summary>
        Public Property ValidationText As String

        ''' <summary>"Warning" or "Informational" for a message that is not an error; else unset.</summary>
        Public Property MessageType As String
#End Region

#Region "Methods"
        ''' <summary>
        ''' The callout's text: the tooltip text, then the validation message (marked when it is a
        ''' warning or a note) on a line of its own.
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim lines As New List(Of String)
            If Not String.IsNullOrWhiteSpace(Text) Then lines.Add(Text)
            If Not String.IsNullOrWhiteSpace(ValidationText) Then
                lines.Add(If(String.IsNullOrEmpty(MessageType), ValidationText, MessageType & ": " & ValidationText))
            End If
            Return String.Join(Environment.NewLine, lines)
        End Function
#End Region

    End Class

End Namespace
