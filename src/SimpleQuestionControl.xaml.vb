' Shows one question as a label followed by an answer editor that fits the question's type, and
' writes the user's edits back into that question. All four editors are built once in the
' constructor. Each DataContext change stores the new Question and calls RenderQuestion, which
' collapses every editor and then shows and fills only the matching one. Edits flow back through
' event handlers: text is committed when the box loses focus, the single checkbox on Checked or
' Unchecked, and each multi-selection option through its own checkbox handler.
Imports System.Windows
Imports System.Windows.Controls
Imports Tormevo.Clinic.ViewModel.SimpleXMLQuestions

Public Class SimpleQuestionControl
    Inherits StackPanel

    Private m_Question As Question
    Private m_lblQuestionText As Label
    Private m_chkAnswer As CheckBox
    Private m_txtAnswer As TextBox
    Private m_spAnswer As StackPanel
    ''' <summary>
    ''' All editors are created and added here once. RenderQuestion only toggles their visibility,
    ''' so the same control can be reused when its DataContext switches to a question of another
    ''' type. Checked and Unchecked both go to OnChecked, so either transition is written back.
    ''' </summary>
    Public Sub New()

        m_lblQuestionText = New Label
        m_chkAnswer = New CheckBox
        m_txtAnswer = New TextBox
        m_txtAnswer.Width = 120

        m_spAnswer = New StackPanel()

        Me.Children.Add(m_lblQuestionText)
        Me.Children.Add(m_chkAnswer)
        Me.Children.Add(m_txtAnswer)
        Me.Children.Add(m_spAnswer)

        AddHandler m_txtAnswer.LostFocus, AddressOf OnAnswerLostFocus
        AddHandler m_chkAnswer.Checked, AddressOf OnChecked
        AddHandler m_chkAnswer.Unchecked, AddressOf OnChecked
        Me.Orientation = Controls.Orientation.Horizontal

    End Sub

    ''' <summary>
    ''' The text box is visible only for the two text question types, so the cast to TextQuestion
    ''' holds whenever this box can lose focus. The answer is committed once per focus loss, not on
    ''' each keystroke.
    ''' </summary>
    Private Sub OnAnswerLostFocus(ByVal sender As Object, ByVal Args As RoutedEventArgs)
        With CType(m_Question, TextQuestion)
            .Answer = m_txtAnswer.Text
            Me.DataContext = m_Question
        End With
    End Sub


    ''' <summary>
    ''' This also runs when RenderQuestion sets IsChecked for a boolean question, which writes the
    ''' same value straight back. IsChecked is a Nullable(Of Boolean), so it is converted on
    ''' assignment to Answer.
    ''' </summary>
    Private Sub OnChecked(ByVal Sender As Object, ByVal Args As RoutedEventArgs)
        With CType(m_Question, BooleanQuestion)
            .Answer = m_chkAnswer.IsChecked
            Me.DataContext = m_Question
        End With
    End Sub


    Private Sub OnMultiSelectionCheckChanged(ByVal Sender As Object, ByVal Args As RoutedEventArgs)
        With CType(m_Question, MultiSelectionQuestion)
            ' The answer is found by matching the checkbox caption to the answer text. Single
            ' throws when no answer, or more than one answer, has that text, so the option texts
            ' within a question must be distinct.
            Dim Answer As MultiSelectionQuestionAnswer = (From ans As MultiSelectionQuestionAnswer In .QuestionAnswers Where ans.Text = CStr(CType(Sender, CheckBox).Content) Select ans).Single
            Answer.IsSelected = CType(Sender, CheckBox).IsChecked
        End With
    End Sub

    Private Sub SimpleQuestionControl_DataContextChanged(ByVal sender As Object, ByVal e As DependencyPropertyChangedEventArgs) Handles Me.DataContextChanged
        ' The new value must be a Question, or the cast fails before anything is rendered.
        m_Question = CType(e.NewValue, Question)
        RenderQuestion()
    End Sub


    ''' <summary>
    ''' Every call starts from a neutral layout: horizontal, all editors collapsed, text box at
    ''' single-line settings. Only the case branch for the question's type then changes what is
    ''' shown, so an earlier question's settings never carry over.
    ''' </summary>
    Private Sub RenderQuestion()

        Me.Orientation = Controls.Orientation.Horizontal
        m_chkAnswer.Visibility = Windows.Visibility.Collapsed
        m_txtAnswer.Visibility = Windows.Visibility.Collapsed
        m_spAnswer.Visibility = Windows.Visibility.Collapsed

        ' These restore the single-line defaults, because the MultiLineText branch enlarges the
        ' box and enables wrapping and Enter. A Height of NaN means automatic height.
        m_txtAnswer.Width = 120
        m_txtAnswer.Height = Double.NaN
        m_txtAnswer.TextWrapping = TextWrapping.NoWrap
        m_txtAnswer.VerticalScrollBarVisibility = Controls.ScrollBarVisibility.Hidden
        m_txtAnswer.AcceptsReturn = False

        m_lblQuestionText.Content() = m_Question.Text

        Select Case m_Question.Type
            Case Question.QuestionTypes.SingleLineText
                m_txtAnswer.Visibility = Windows.Visibility.Visible
                m_txtAnswer.Text = CType(m_Question, TextQuestion).Answer
            Case Question.QuestionTypes.MultiLineText
                m_txtAnswer.Visibility = Windows.Visibility.Visible
                m_txtAnswer.Text = CType(m_Question, TextQuestion).Answer
                m_txtAnswer.Width = 300
                m_txtAnswer.Height = 50
                m_txtAnswer.TextWrapping = TextWrapping.Wrap
                m_txtAnswer.VerticalScrollBarVisibility = Controls.ScrollBarVisibility.Visible
                m_txtAnswer.AcceptsReturn = True
            Case Question.QuestionTypes.BooleanQuestion
                m_chkAnswer.Visibility = Windows.Visibility.Visible
                m_chkAnswer.IsChecked = CType(m_Question, BooleanQuestion).Answer
            Case Question.QuestionTypes.MultiSelectionQuestion
                m_spAnswer.Visibility = Windows.Visibility.Visible
                ' Vertical orientation stacks the option list under the label instead of beside
                ' it.
                Me.Orientation = Controls.Orientation.Vertical
                AddMultiSelectList(m_spAnswer, CType(m_Question, MultiSelectionQuestion).QuestionAnswers)
        End Select

    End Sub

    Public Sub AddMultiSelectList(ByVal Panel As StackPanel, ByVal QuestionAnswers As List(Of MultiSelectionQuestionAnswer))
        ' Clearing first keeps a re-render from adding duplicate options.
        Panel.Children.Clear()
        For Each Answer As MultiSelectionQuestionAnswer In QuestionAnswers
            Dim Check As New CheckBox
            Check.Content = Answer.Text
            ' IsChecked is set before the handlers are attached, so building the list does not
            ' raise OnMultiSelectionCheckChanged.
            Check.IsChecked = Answer.IsSelected
            AddHandler Check.Checked, AddressOf OnMultiSelectionCheckChanged
            AddHandler Check.Unchecked, AddressOf OnMultiSelectionCheckChanged
            Panel.Children.Add(Check)
        Next

    End Sub

End Class
