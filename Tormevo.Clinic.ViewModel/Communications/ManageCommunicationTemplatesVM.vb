Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' Keeps the subject line of each communication template, by communication type and template.
    ''' </summary>
    Public Class ManageCommunicationTemplatesVM
        Inherits CommunicationScreenBase

#Region "Fields"
        ''' <summary>
        ''' There is one record for each pair of communication type and template code, and Save
        ''' looks that record up by both codes.
        ''' </summary>
        Private Const Entity As String = "CommunicationTemplate"
        ''' <summary>
        ''' These columns are used both to fill the grid at first and to reload it after each save.
        ''' </summary>
        Private Shared ReadOnly Columns As String() = {"CommunicationType", "TemplateCode", "Subject"}
#End Region

        Public Sub New()
            Me.New(Nothing)
        End Sub

        Public Sub New(facade As DataFacadeProxy)
            MyBase.New(facade)
            CommunicationTypes = ListOf("CommunicationType")
            CommunicationTemplates = ListOf("CommunicationTemplate")
            ' The command always runs; Save records its own validation error when the input is not
            ' complete.
            TemplateResults = New SearchResults(New RelayCommand(AddressOf Save), "Save")
            ' Filling the grid here makes every saved subject show before anything is chosen.
            LoadResults(Entity, TemplateResults, Columns)
        End Sub

#Region "Properties"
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
            ' All three values are required, and a subject of only whitespace counts as missing.
            If typeCode Is Nothing OrElse templateCode Is Nothing OrElse String.IsNullOrWhiteSpace(TemplateSubject) Then
                AddValidationError("TemplateSubject", New ArgumentException("Choose a communication type and a template, and enter a subject."))
                Return
            End If
            ' Reusing the matching record updates the subject of that pair instead of adding a
            ' second record. A new record is made only when no match is found.
            Dim record As DataRecord = If(FindFirst(Entity, New Dictionary(Of String, String) From {{"CommunicationType", typeCode}, {"TemplateCode", templateCode}}), New DataRecord())
            record("CommunicationType") = typeCode
            record("TemplateCode") = templateCode
            ' The subject is saved trimmed, so leading and trailing spaces are never stored.
            record("Subject") = TemplateSubject.Trim()
            ' Besides saving, SaveAndShow clears PageIsDirty, reloads the whole grid and posts the
            ' status message.
            SaveAndShow(Entity, record, "The template subject is saved.", TemplateResults, Columns)
        End Sub
#End Region

    End Class

End Namespace
