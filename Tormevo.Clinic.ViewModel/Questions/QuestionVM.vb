Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' One question of a questionnaire: its place in the question tree, its type (1-4 one answer,
    ''' 5 several answers, 6 free text, 7 drop-down), its answers, and whether its follow-up
    ''' questions show.
    ''' </summary>
    Public Class QuestionVM
        Inherits NotifyPropertyChangedBase

#Region "Fields"
        Private m_ShowChildren As Boolean
        Private m_SelectedDropDownAnswer As QuestionAnswerVM
#End Region

#Region "Events"
        ''' <summary>Raised when the answers change whether the follow-up questions show.</summary>
        Public Event OnAnswerUpdate(question As QuestionVM, showChildren As Boolean)

        ''' <summary>Raised on every change of an answer, so the owner can save it.</summary>
        Friend Event AnswerChanged(question As QuestionVM)
#End Region

#Region "Properties"
        Public Property ID As Integer
        ''' <summary>The question this one follows up; Nothing for a top-level question.</summary>
        Public Property QuestionParentID As Integer?
        Public Property QuestionTypeID As Integer
        Public Property QuestionText As String
        Public Property IsRequired As Boolean
        Public Property QuestionNumber As String
        Public Property ParentQuestionNumber As String
        Public ReadOnly Property QuestionAnswers As New List(Of QuestionAnswerVM)

        ''' <summary>
        ''' The answer text that opens the follow-up questions; Nothing when any answer opens them.
        ''' </summary>
        Public Property FollowUpAnswerText As String

        Public ReadOnly Property ShowChildren As Boolean
            Get
                Return m_ShowChildren
            End Get
        End Property

        ''' <summary>The answer chosen in the drop-down; choosing it selects it alone.</summary>
        Public Property SelectedDropDownAnswer As QuestionAnswerVM
            Get
                Return m_SelectedDropDownAnswer
            End Get
            Set(value As QuestionAnswerVM)
                m_SelectedDropDownAnswer = value
                For Each answer In QuestionAnswers
                    answer.IsSelected = answer Is value
                Next
                RaisePropertyChanged("SelectedDropDownAnswer")
            End Set
        End Property
#End Region

#Region "Methods"
        ''' <summary>
        ''' Called by an answer when it changes: works out ShowChildren again (a selected answer
        ''' that is the follow-up answer, or any when none is named), tells the view when that
        ''' changed, and tells the owner to save.
        ''' </summary>
        Friend Sub OnAnswerChanged()
            Dim show As Boolean = QuestionAnswers.Any(Function(answer) answer.IsSelected AndAlso
                (FollowUpAnswerText Is Nothing OrElse String.Equals(answer.AnswerText, FollowUpAnswerText, StringComparison.OrdinalIgnoreCase)))
            If show <> m_ShowChildren Then
                m_ShowChildren = show
                RaisePropertyChanged("ShowChildren")
                RaiseEvent OnAnswerUpdate(Me, show)
            End If
            RaiseEvent AnswerChanged(Me)
        End Sub
#End Region

    End Class

    ''' <summary>
    ''' One answer of a question: its text, whether it is chosen, and the free text given with it.
    ''' </summary>
    Public Class QuestionAnswerVM
        Inherits NotifyPropertyChangedBase

#Region "Fields"
        Private ReadOnly m_Question As QuestionVM
        Private m_IsSelected As Boolean
        Private m_FreeFormAnswerText As String
#End Region

        Public Sub New(question As QuestionVM)
            m_Question = question
        End Sub

#Region "Properties"
        Public Property AnswerText As String
        ''' <summary>True when the answer takes free text beside it.</summary>
        Public Property IsFreeForm As Boolean

        Public Property IsSelected As Boolean
            Get
                Return m_IsSelected
            End Get
            Set(value As Boolean)
                If value = m_IsSelected Then Return
                m_IsSelected = value
                RaisePropertyChanged("IsSelected")
                m_Question.OnAnswerChanged()
            End Set
        End Property

        Public Property FreeFormAnswerText As String
            Get
                Return m_FreeFormAnswerText
            End Get
            Set(value As String)
                If value = m_FreeFormAnswerText Then Return
                m_FreeFormAnswerText = value
                RaisePropertyChanged("FreeFormAnswerText")
                m_Question.OnAnswerChanged()
            End Set
        End Property
#End Region

    End Class

End Namespace
