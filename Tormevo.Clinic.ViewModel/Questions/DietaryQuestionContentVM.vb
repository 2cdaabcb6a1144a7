Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy
Imports Tormevo.Clinic.ViewModel.SimpleXMLQuestions

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' View model of the dietary questions page: plain questions read from the server's
    ''' reference lists, their saved answers, and Save.
    ''' </summary>
    ''' <remarks>
    ''' Lists: SimpleQuestion (code = the QuestionTypes name, description = the text) and
    ''' SimpleQuestionAnswer (code = the question text, description = a choice). The answers are
    ''' one SimpleQuestionAnswers record whose fields are the question texts.
    ''' </remarks>
    Public Class DietaryQuestionContentVM
        Inherits ViewModelBase

#Region "Fields"
        Private Const AnswersEntity As String = "SimpleQuestionAnswers"
        Private ReadOnly m_Facade As DataFacadeProxy
        Private m_Answers As DataRecord
#End Region

        Public Sub New()
            Me.New(DataServicesFactory.GetDataFacade())
        End Sub

        Public Sub New(facade As DataFacadeProxy)
            m_Facade = facade
            m_Answers = If(m_Facade.Search(AnswersEntity, New Dictionary(Of String, String)).FirstOrDefault(), New DataRecord)
            Dim choices = m_Facade.GetReferenceList("SimpleQuestionAnswer")
            For Each item In m_Facade.GetReferenceList("SimpleQuestion")
                Dim type = DirectCast([Enum].Parse(GetType(Question.QuestionTypes), item.Code), Question.QuestionTypes)
                Dim question As Question
                Select Case type
                    Case Question.QuestionTypes.BooleanQuestion
                        question = New BooleanQuestion
                    Case Question.QuestionTypes.MultiSelectionQuestion
                        question = New MultiSelectionQuestion With {.QuestionAnswers = choices.Where(Function(c) c.Code = item.Description).Select(Function(c) New MultiSelectionQuestionAnswer With {.Text = c.Description}).ToList()}
                    Case Else
                        question = New TextQuestion
                End Select
                question.Text = item.Description
                question.Type = type
                question.AnswerValue = m_Answers(question.Text)
                Questions.Add(question)
            Next
            SaveCommand = New RelayCommand(AddressOf Save)
        End Sub

#Region "Properties"
        Public ReadOnly Property Questions As New List(Of Question)
        Public ReadOnly Property SaveCommand As ICommand
#End Region

#Region "Methods"
        ''' <summary>Saves every question's answer in the one answers record and says so.</summary>
        Private Sub Save(parameter As Object)
            For Each question In Questions
                m_Answers(question.Text) = question.AnswerValue
            Next
            m_Answers = m_Facade.Save(AnswersEntity, m_Answers)
            ShowStatus("The answers are saved.")
        End Sub
#End Region

    End Class

End Namespace
