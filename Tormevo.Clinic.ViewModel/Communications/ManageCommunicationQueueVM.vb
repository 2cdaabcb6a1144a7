Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' Searches the queue of communications waiting to be sent, by appointment type, template,
    ''' days back, family, last name and the level that sends them.
    ''' </summary>
    Public Class ManageCommunicationQueueVM
        Inherits CommunicationScreenBase

#Region "Fields"
        ''' <summary>
        ''' This is the backing field of IncludeExpiredTemplates. Setting that property rebuilds the
        ''' template list instead of filtering the one already held.
        ''' </summary>
        Private m_IncludeExpiredTemplates As Boolean
        ''' <summary>
        ''' At first this holds only the current templates. Each set of IncludeExpiredTemplates
        ''' replaces it with a new list, so a view sees the change only through the
        ''' CommunicationTemplates notification.
        ''' </summary>
        Private m_CommunicationTemplates As List(Of CommunicationListItem)
#End Region

        ''' <summary>
        ''' Passing Nothing lets the base constructor use the program's own facade.
        ''' </summary>
        Public Sub New()
            Me.New(Nothing)
        End Sub

        Public Sub New(facade As DataFacadeProxy)
            MyBase.New(facade)
            ' The pick lists are read once, here, before any view binds, because these properties
            ' raise no change notification. Only the template list is read again later.
            AppointmentTypes = ListOf("AppointmentType")
            SentByLevels = ListOf("SentByLevel")
            m_CommunicationTemplates = ListOf("CommunicationTemplate")
            ' The search command has no condition, so it can always run; Search checks its own
            ' input and records its own validation error.
            QueueResults = New SearchResults(New RelayCommand(AddressOf Search), "Search")
        End Sub

#Region "Properties"
        Public ReadOnly Property AppointmentTypeText As String = "Appointment Type"
        Public ReadOnly Property IncludeExpiredTemplatesText As String = "Include expired templates"
        Public ReadOnly Property DaysToSearchBackText As String = "Days Back"
        Public ReadOnly Property FamilyIDText As String = "Family ID"
        Public ReadOnly Property LastNameText As String = "Last Name"
        Public ReadOnly Property SentByLevelText As String = "Sent By"

        Public ReadOnly Property AppointmentTypes As List(Of CommunicationListItem)
        Public ReadOnly Property SentByLevels As List(Of CommunicationListItem)
        ''' <summary>
        ''' The selections are held as Object. ChosenCode turns Nothing, or anything that is not a
        ''' CommunicationListItem, into a Nothing code.
        ''' </summary>
        Public Property SelectedAppointmentTypeItem As Object
        Public Property SelectedCommunicationTemplateItem As Object
        Public Property SelectedSentByLevelItem As Object
        ''' <summary>
        ''' Days back is kept as the text the user typed; only Search parses and checks it.
        ''' </summary>
        Public Property DaysToSearchBack As String
        Public Property FamilyID As String
        Public Property LastName As String

        ''' <summary>The templates to choose from; expired ones only when they are asked for.</summary>
        Public ReadOnly Property CommunicationTemplates As List(Of CommunicationListItem)
            Get
                Return m_CommunicationTemplates
            End Get
        End Property

        Public Property IncludeExpiredTemplates As Boolean
            Get
                Return m_IncludeExpiredTemplates
            End Get
            Set(value As Boolean)
                ' The list is rebuilt from the current templates each time. With the flag set, the
                ' expired ones are appended after them and marked IsExpired, so clearing the flag
                ' drops them again.
                m_IncludeExpiredTemplates = value
                m_CommunicationTemplates = ListOf("CommunicationTemplate")
                If value Then m_CommunicationTemplates.AddRange(ListOf("ExpiredCommunicationTemplate", True))
                ' The list's own name is raised because the view must read the new list object.
                RaisePropertyChanged("CommunicationTemplates")
            End Set
        End Property

        ''' <summary>The communications found by the last search and the search command.</summary>
        Public ReadOnly Property QueueResults As SearchResults
#End Region

#Region "Methods"
        ''' <summary>
        ''' Finds the queued communications matching the criteria given (last name: starting with),
        ''' queued within the days back when they are given.
        ''' </summary>
        Public Sub Search(parameter As Object)
            ' Clearing first lets a corrected entry remove the old message. The call does nothing
            ' when no error was recorded.
            ClearValidationErrors("DaysToSearchBack")
            Dim days As Integer = 0
            Dim hasDays As Boolean = Not String.IsNullOrWhiteSpace(DaysToSearchBack)
            ' Empty or whitespace text means no date limit. Otherwise the text must parse as an
            ' Integer of 0 or more, so "-3", "2.5" and "abc" each stop the search with an error
            ' and leave the previous results showing.
            If hasDays AndAlso Not (Integer.TryParse(DaysToSearchBack, days) AndAlso days >= 0) Then
                AddValidationError("DaysToSearchBack", New ArgumentException("Days back must be a whole number of days."))
                Return
            End If
            ' A blank last name passes Nothing. A name such as " smi " becomes "smi*", which asks
            ' for names that start with it.
            Dim criteria As New Dictionary(Of String, String) From {
                {"AppointmentType", ChosenCode(SelectedAppointmentTypeItem)},
                {"TemplateCode", ChosenCode(SelectedCommunicationTemplateItem)},
                {"SentByLevel", ChosenCode(SelectedSentByLevelItem)},
                {"FamilyId", FamilyID},
                {"LastName", If(String.IsNullOrWhiteSpace(LastName), Nothing, LastName.Trim() & "*")}}
            Dim found As IEnumerable(Of DataRecord) = m_Facade.Search("CommunicationQueue", criteria)
            If hasDays Then
                ' For example, if today is day 10, then 3 days back gives day 7 at midnight, so
                ' rows queued on day 7 or later are kept; 0 keeps only today's rows.
                Dim since As Date = Date.Today.AddDays(-days)
                ' A row whose QueuedOn does not parse as a date is dropped. The Where runs only
                ' when ToDataView enumerates the rows.
                found = found.Where(Function(r)
                                        Dim queuedOn As Date
                                        Return Date.TryParse(r("QueuedOn"), queuedOn) AndAlso queuedOn >= since
                                    End Function)
            End If
            ' These names set both the grid's columns, in this order, and the record fields each
            ' column reads.
            QueueResults.Items = ToDataView(found, "QueuedOn", "FamilyId", "LastName", "AppointmentType", "TemplateCode", "SentByLevel")
        End Sub
#End Region

    End Class

End Namespace
