Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' View model of the question document: the question tree read from the server's reference
    ''' lists, with the answers saved before shown again and saved on every change.
    ''' </summary>
    ''' <remarks>
    ''' Lists (code = question id): Question (text), QuestionParent (id of the question it
    ''' follows up), QuestionType (1-7), QuestionRequired, QuestionAnswer (an answer text, in
    ''' order), QuestionFreeFormAnswer (an answer that takes free text), QuestionFollowUp (the
    ''' answer that opens the follow-up questions). Answers are QuestionResponse records
    ''' (QuestionId, Answers as the chosen texts joined by "; ", FreeFormText).
    ''' </remarks>
    Public Class QuestionFlowDocumentReader
        Inherits ViewModelBase

#Region "Fields"
        Private Const ResponseEntity As String = "QuestionResponse"
        Private Const AnswerSeparator As String = "; "
        Private ReadOnly m_Facade As DataFacadeProxy
        Private ReadOnly m_Responses As New Dictionary(Of Integer, DataRecord)
        Private m_Loading As Boolean
#End Region

        Public Sub New()
            Me.New(DataServicesFactory.GetDataFacade())
        End Sub

        Public Sub New(facade As DataFacadeProxy)
            m_Facade = facade
            Questions = LoadQuestions()
        End Sub

#Region "Properties"
        Public ReadOnly Property Questions As IList(Of QuestionVM)
#End Region

#Region "Methods"
        Private Function LoadQuestions() As IList(Of QuestionVM)
            Dim byId As New Dictionary(Of Integer, QuestionVM)
            Dim list As New List(Of QuestionVM)
            For Each item In m_Facade.GetReferenceList("Question")
                Dim question As New QuestionVM With {.ID = CInt(item.Code), .QuestionText = item.Description}
                byId(question.ID) = question
                list.Add(question)
                AddHandler question.AnswerChanged, AddressOf SaveResponse
            Next
            For Each item In m_Facade.GetReferenceList("QuestionParent")
                byId(CInt(item.Code)).QuestionParentID = CInt(item.Description)
            Next
            For Each item In m_Facade.GetReferenceList("QuestionType")
                byId(CInt(item.Code)).QuestionTypeID = CInt(item.Description)
            Next
            For Each item In m_Facade.GetReferenceList("QuestionRequired")
                byId(CInt(item.Code)).IsRequired = True
            Next
            For Each item In m_Facade.GetReferenceList("QuestionFollowUp")
                byId(CInt(item.Code)).FollowUpAnswerText = item.Description
            Next
            For Each listName In {"QuestionAnswer", "QuestionFreeFormAnswer"}
                For Each item In m_Facade.GetReferenceList(listName)
                    Dim question As QuestionVM = byId(CInt(item.Code))
                    question.QuestionAnswers.Add(New QuestionAnswerVM(question) With {.AnswerText = item.Description, .IsFreeForm = listName = "QuestionFreeFormAnswer"})
                Next
            Next
            ' A free-text question binds its box to its first answer.
            For Each question In list.Where(Function(q) q.QuestionTypeID = 6 AndAlso q.QuestionAnswers.Count = 0)
                question.QuestionAnswers.Add(New QuestionAnswerVM(question) With {.IsFreeForm = True})
            Next
            RestoreResponses(byId)
            Return list
        End Function

        ''' <summary>Puts the saved answers back on their questions, saving nothing meanwhile.</summary>
        Private Sub RestoreResponses(byId As Dictionary(Of Integer, QuestionVM))
            m_Loading = True
            For Each response In m_Facade.Search(ResponseEntity, New Dictionary(Of String, String))
                Dim question As QuestionVM = Nothing
                If Not byId.TryGetValue(CInt(response("QuestionId")), question) Then Continue For
                m_Responses(question.ID) = response
                Dim chosen = If(response("Answers"), "").Split({AnswerSeparator}, StringSplitOptions.RemoveEmptyEntries)
                For Each answer In question.QuestionAnswers
                    If chosen.Contains(answer.AnswerText) Then answer.IsSelected = True
                    If answer.IsFreeForm AndAlso (answer.IsSelected OrElse question.QuestionTypeID = 6) Then answer.FreeFormAnswerText = response("FreeFormText")
                Next
                If question.QuestionTypeID = 7 Then question.SelectedDropDownAnswer = question.QuestionAnswers.FirstOrDefault(Function(a) a.IsSelected)
            Next
            m_Loading = False
        End Sub

        ''' <summary>Saves the question's chosen answers and free text as its QuestionResponse record.</summary>
        Private Sub SaveResponse(question As QuestionVM)
            If m_Loading Then Return
            Dim response As DataRecord = Nothing
            If Not m_Responses.TryGetValue(question.ID, response) Then response = New DataRecord
            response("QuestionId") = question.ID.ToString()
            response("Answers") = String.Join(AnswerSeparator, question.QuestionAnswers.Where(Function(a) a.IsSelected AndAlso Not String.IsNullOrEmpty(a.AnswerText)).Select(Function(a) a.AnswerText))
            response("FreeFormText") = question.QuestionAnswers.Where(Function(a) a.IsFreeForm).Select(Function(a) a.FreeFormAnswerText).FirstOrDefault(Function(text) Not String.IsNullOrEmpty(text))
            m_Responses(question.ID) = m_Facade.Save(ResponseEntity, response)
        End Sub
#End Region

    End Class

End Namespace
