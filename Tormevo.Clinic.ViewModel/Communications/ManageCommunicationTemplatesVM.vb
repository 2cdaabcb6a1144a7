Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' Keeps the subject line of each communication template, by communication type and template.
    ''' </summary>
    Public Class ManageCommunicationTemplatesVM
        Inherits ViewModelBase

#Region "Fields"
        Private ReadOnly m_Facade As DataFacadeProxy
#End Region

        Public Sub New()
            Me.New(DataServicesFactory.GetDataFacade())
        End Sub

        Public Sub New(facade As DataFacadeProxy)
            m_Facade = facade
            CommunicationTypes = ToListItems(facade.GetReferenceList("CommunicationType"))
            CommunicationTemplates = ToListItems(facade.GetReferenceList("CommunicationTemplate"))
            TemplateResults = New SearchResults(New RelayCommand(AddressOf Save), "Save")
            LoadTemplates()
        End Sub

#Region "Properties"
        Public ReadOnly Property CommTypeText As String = "Communication Type"
        Public ReadOnly Property TemplateTypeText As String = "Template"
        Public ReadOnly Property TemplateSubjectText As String = "Subject"

        Public ReadOnly Property CommunicationTypes As List(Of CommunicationListItem)
        Public ReadOnly Property CommunicationTemplates As List(Of CommunicationListItem)
        Public Property SelectedCommunicationTypeItem As Object
        Public Property SelectedCommunicationTemplateItem As Object
        Public Property TemplateSubject As String

        ''' <summary>The saved template subjects and the save command.</summary>
        Public ReadOnly Property TemplateResults As SearchResults
#End Region

#Region "Methods"
        ''' <summary>
        ''' Saves the subject of the chosen template of the chosen type, replacing the one saved before.
        ''' </summary>
        Public Sub Save(parameter As Object)
            ClearValidationErrors("TemplateSubject")
            Dim typeCode As String = ChosenCode(SelectedCommunicationTypeItem)
            Dim templateCode As String = ChosenCode(SelectedCommunicationTemplateItem)
            If typeCode Is Nothing OrElse templateCode Is Nothing OrElse String.IsNullOrWhiteSpace(TemplateSubject) Then
                AddValidationError("TemplateSubject", New ArgumentException("Choose a communication type and a template, and enter a subject."))
                Return
            End If
            Dim record As DataRecord = m_Facade.Search("CommunicationTemplate", New Dictionary(Of String, String) From {{"CommunicationType", typeCode}, {"TemplateCode", templateCode}}).FirstOrDefault()
            If record Is Nothing Then record = New DataRecord()
            record("CommunicationType") = typeCode
            record("TemplateCode") = templateCode
            record("Subject") = TemplateSubject.Trim()
            m_Facade.Save("CommunicationTemplate", record)
            PageIsDirty = False
            LoadTemplates()
            ShowStatus("The template subject is saved.")
        End Sub

        Private Sub LoadTemplates()
            TemplateResults.Items = ToDataView(m_Facade.Search("CommunicationTemplate", New Dictionary(Of String, String)), "CommunicationType", "TemplateCode", "Subject")
        End Sub
#End Region

    End Class

End Namespace
