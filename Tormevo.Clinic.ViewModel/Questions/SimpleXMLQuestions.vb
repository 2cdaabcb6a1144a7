Namespace Tormevo.Clinic.ViewModel.SimpleXMLQuestions

    ''' <summary>
    ''' A plain question with one answer editor: a line or a box of text, a yes/no check, or a
    ''' list of choices.
    ''' </summary>
    Public MustInherit Class Question

        Public Enum QuestionTypes
            SingleLineText
            MultiLineText
            BooleanQuestion
            MultiSelectionQuestion
        End Enum

        Public Property Text As String
        Public Property Type As QuestionTypes

        ''' <summary>The answer as saved: the text, Yes/No, or the chosen texts joined by "; ".</summary>
        Public MustOverride Property AnswerValue As String

    End Class

    ''' <summary>A question answered with text (one line or several).</summary>
    Public Class TextQuestion
        Inherits Question

        Public Property Answer As String

        Public Overrides Property AnswerValue As String
            Get
                Return Answer
            End Get
            Set(value As String)
                Answer = value
            End Set
        End Property
    End Class

    ''' <summary>A yes/no question; Nothing until answered.</summary>
    Public Class BooleanQuestion
        Inherits Question

        Public Property Answer As Boolean?

        Public Overrides Property AnswerValue As String
            Get
                Return If(Answer.HasValue, If(Answer.Value, "Yes", "No"), Nothing)
            End Get
            Set(value As String)
                Answer = If(String.IsNullOrEmpty(value), CType(Nothing, Boolean?), value = "Yes")
            End Set
        End Property
    End Class

    ''' <summary>A question answered by checking any of its choices.</summary>
    Public Class MultiSelectionQuestion
        Inherits Question

        Public Property QuestionAnswers As New List(Of MultiSelectionQuestionAnswer)

        Public Overrides Property AnswerValue As String
            Get
                Return String.Join("; ", QuestionAnswers.Where(Function(a) a.IsSelected.GetValueOrDefault()).Select(Function(a) a.Text))
            End Get
            Set(value As String)
                Dim chosen = If(value, "").Split({"; "}, StringSplitOptions.RemoveEmptyEntries)
                For Each answer In QuestionAnswers
                    answer.IsSelected = chosen.Contains(answer.Text)
                Next
            End Set
        End Property
    End Class

    ''' <summary>One choice of a multi-selection question.</summary>
    Public Class MultiSelectionQuestionAnswer
        Public Property Text As String
        Public Property IsSelected As Boolean?
    End Class

End Namespace
