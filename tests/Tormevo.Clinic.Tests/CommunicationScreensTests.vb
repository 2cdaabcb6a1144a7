Imports System.IO
Imports Tormevo.Clinic.ViewModel
Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy
Imports Tormevo.ServerStandIn
Imports Xunit

''' <summary>
''' The server stand-in with the reference lists of the communication, reference-table, process and news screens.
''' </summary>
Public Class CommunicationServerFixture
    Inherits StandInServerFixture

    Public Sub New()
        ' Each entry reads as entity|code|name. The two NewsLink rows, one a web address and one
        ' not, serve NewsKeepsOnlyWebAddresses. The ReferenceTables rows give the table list that
        ' ReferenceTableListVM shows.
        MyBase.New({"AppointmentType|CERT|Certification", "AppointmentType|NE|Nutrition Education",
            "CommunicationTemplate|REMIND|Appointment Reminder", "SentByLevel|CLINIC|Clinic",
            "CommunicationType|LETTER|Letter", "CommunicationType|TEXT|Text Message",
            "ReferenceTables|AppointmentType|Appointment types", "ReferenceTables|AuditReason|Audit reasons",
            "NewsLink|https://news.example.org/wic|News", "NewsLink|notalink|Broken",
            "OutreachType|SCHOOL|School", "Agency|100|North Agency", "Agency|200|South Agency", "Clinic|101|North Clinic"})
    End Sub
End Class

''' <summary>
''' All tests share one fixture, and with it one server data set, so any test that counts records
''' uses its own entity or its own selection.
''' </summary>
Public Class CommunicationScreensTests
    Implements IClassFixture(Of CommunicationServerFixture)

    ''' <summary>
    ''' The facade of the shared fixture; every save and search in these tests goes through it.
    ''' </summary>
    Private ReadOnly m_Facade As DataFacadeProxy

    Public Sub New(fixture As CommunicationServerFixture)
        m_Facade = fixture.Facade
    End Sub

    Private Sub Queue(lastName As String, queuedOn As Date)
        Dim record As New DataRecord()
        record("LastName") = lastName
        record("AppointmentType") = "CERT"
        ' The queue date is stored as yyyy-MM-dd text, with the appointment type fixed to CERT.
        record("QueuedOn") = queuedOn.ToString("yyyy-MM-dd")
        m_Facade.Save("CommunicationQueue", record)
    End Sub

    <Fact>
    Public Sub QueueSearchFindsRecentCommunicationsAndRefusesBadDaysBack()
        Queue("Lindqvist", Date.Today)
        ' Both last names begin with "lind". Only the date separates them once the search is
        ' limited to 30 days back: the second record is 40 days old.
        Queue("Lindgren", Date.Today.AddDays(-40))
        Dim vm As New ManageCommunicationQueueVM(m_Facade)
        ' The list shows the names of the fixture's appointment types, in fixture order.
        Assert.Equal({"Certification", "Nutrition Education"}, vm.AppointmentTypes.Select(Function(t) t.ItemText))

        vm.SelectedAppointmentTypeItem = vm.AppointmentTypes(0)
        ' The lowercase "lind" still finds a capitalised name, so the last-name match ignores
        ' case.
        vm.LastName = "lind"
        vm.DaysToSearchBack = "30"
        vm.QueueResults.Command.Execute(Nothing)
        Assert.Equal("Lindqvist", Assert.Single(vm.QueueResults.Items.Cast(Of System.Data.DataRowView)())("LastName"))

        ' Days back must be a number. Text gives one validation error, and the search does not
        ' run, so the earlier single result stays.
        vm.DaysToSearchBack = "a month"
        vm.QueueResults.Command.Execute(Nothing)
        Assert.Single(vm.ValidationErrors)
        Assert.Equal(1, vm.QueueResults.Items.Count)
    End Sub

    <Fact>
    Public Sub TemplateSubjectIsSavedOnceAndNeedsASubject()
        Dim vm As New ManageCommunicationTemplatesVM(m_Facade)
        vm.SelectedCommunicationTypeItem = vm.CommunicationTypes(0)
        vm.SelectedCommunicationTemplateItem = vm.CommunicationTemplates(0)
        ' A subject of only white space counts as missing, and nothing is saved.
        vm.TemplateSubject = " "
        vm.TemplateResults.Command.Execute(Nothing)
        Assert.Single(vm.ValidationErrors)
        Assert.Empty(m_Facade.Search("CommunicationTemplate", New Dictionary(Of String, String)))

        vm.TemplateSubject = "Your appointment"
        vm.TemplateResults.Command.Execute(Nothing)
        vm.TemplateSubject = "Your next appointment"
        ' Saving again for the same type and template updates the one stored record instead of
        ' adding a second. The later subject wins.
        vm.TemplateResults.Command.Execute(Nothing)

        Assert.Empty(vm.ValidationErrors)
        Assert.Equal("Your next appointment", Assert.Single(m_Facade.Search("CommunicationTemplate", New Dictionary(Of String, String)))("Subject"))
        ' A fresh view model reads the saved template back from the server and shows exactly one
        ' row.
        Assert.Equal(1, New ManageCommunicationTemplatesVM(m_Facade).TemplateResults.Items.Count)
    End Sub

    <Fact>
    Public Sub CommunicationTypeSettingsAreSavedAndShownAgain()
        Dim vm As New ManageCommunicationTypesVM(m_Facade)
        vm.SelectedCommunicationTypeItem = vm.CommunicationTypes.Single(Function(t) t.Code = "LETTER")
        vm.ShortSubject = "Reminder"
        vm.IsMilestoneText = True
        ' The value 120 fails validation and 6 passes; the error count shows the first save is
        ' refused.
        vm.Months = "120"
        vm.CommunicationTypesResults.Command.Execute(Nothing)
        Assert.Single(vm.ValidationErrors)

        vm.Months = "6"
        vm.CommunicationTypesResults.Command.Execute(Nothing)

        ' A new view model loads the stored settings again when the type is selected. This shows
        ' that the values came from the server and not from the first view model.
        Dim again As New ManageCommunicationTypesVM(m_Facade)
        again.SelectedCommunicationTypeItem = again.CommunicationTypes.Single(Function(t) t.Code = "LETTER")
        Assert.Equal("Reminder", again.ShortSubject)
        Assert.True(again.IsMilestoneText)
        Assert.Equal("6", again.Months)
    End Sub

    <Fact>
    Public Sub ReferenceTableIsAddedButReferenceDataIsNotDeleted()
        Dim vm As New ReferenceTableListVM(m_Facade)
        Assert.Equal({"AppointmentType", "AuditReason"}, vm.Tables.RefTableList.Select(Function(t) t.RefTableName))

        vm.ReferenceTable = vm.Tables.RefTableList(0)
        ' Deleting a table is refused: the view does not switch to save-or-cancel mode, and both
        ' tables remain.
        vm.DeleteCommand.Execute(Nothing)
        Assert.False(vm.SaveOrCancel)
        Assert.Equal(2, vm.Tables.RefTableList.Count)

        ' Adding a table names it NewTable1 and puts the view into save-or-cancel mode.
        ' SaveAllCommand then stores it, and it appears last when the list is read again.
        vm.AddReferenceTableCommand.Execute(Nothing)
        Assert.True(vm.SaveOrCancel)
        vm.SaveAllCommand.Execute(Nothing)

        Assert.Equal("NewTable1", New ReferenceTableListVM(m_Facade).Tables.RefTableList.Last().RefTableName)
    End Sub

    <Fact>
    Public Sub ReferenceCodesTurnIntoDescriptionsAndBack()
        ' ReferenceTables is used through its type, so its facade is set here before any lookup.
        ReferenceTables.Facade = m_Facade
        ' The code lookup ignores case: "text" finds TEXT.
        Assert.Equal("Text Message", ReferenceTables.DescriptionOf("CommunicationType", "text"))
        Assert.Equal("LETTER", ReferenceTables.CodeOf("CommunicationType", "Letter"))
        ' A code that is not in the list comes back unchanged as its own description.
        Assert.Equal("FAX", ReferenceTables.DescriptionOf("CommunicationType", "FAX"))
    End Sub

    <Fact>
    Public Sub ProcessDetailShowsTheLatestProcess()
        Dim first As New DataRecord()
        first("Status") = "Complete"
        m_Facade.Save("BatchProcess", first)
        Dim second As New DataRecord()
        second("Status") = "In-Progress"
        ' The Details text holds steps separated by ";;", which the view model splits into one
        ' entry per step.
        second("Details") = "Read the file;;Checked 12 rows"
        m_Facade.Save("BatchProcess", second)

        ' Two processes are stored, and the view shows the one saved last.
        Dim vm As New SingleProcessDetailVM(m_Facade)
        Assert.Equal("In-Progress", vm.Status)
        Assert.Equal({"Read the file", "Checked 12 rows"}, vm.Details)
    End Sub

    <Fact>
    Public Sub OutreachListsComeFromTheServerAndSelectionKeepsTheOtherList()
        Dim vm As New AddEditViewOutreachOrganizationVM(m_Facade)
        Assert.Equal({"School"}, vm.OutreachTypeList.Select(Function(t) t.ItemValue))
        vm.SelectionChangedCommand.Execute(New List(Of Object) From {vm.ClinicList(0)})

        ' Selecting an agency leaves the clinic selected earlier as it is. Each selection command
        ' changes only the list its items come from.
        vm.SelectionChangedCommand.Execute(New List(Of Object) From {vm.LocalAgencyList(1)})
        ' An empty deselect list clears nothing.
        vm.DeselectCommand.Execute(New List(Of Object))

        Assert.Equal({False, True}, vm.LocalAgencyList.Select(Function(a) a.IsSelected))
        Assert.True(vm.ClinicList(0).IsSelected)
        Assert.True(vm.PageIsDirty)

        vm.SaveCommand.Execute(Nothing)
        ' Saving without an outreach type or an organization name gives one validation error and
        ' stores nothing.
        Assert.Single(vm.ValidationErrors)
        vm.OutreachType = "School"
        vm.OrganizationName = "Hill School"
        vm.Contacts(0).FirstName.ItemValue = "Ann"
        vm.SaveCommand.Execute(Nothing)
        Dim saved As DataRecord = m_Facade.Search("OutreachOrganization", New Dictionary(Of String, String) From {{"Name", "Hill School"}}).Single()
        ' The agency picked is the second in the list, code 200, and the clinic is 101. Each is
        ' saved as its code.
        Assert.Equal({"200", "101"}, {saved("Agencies"), saved("Clinics")})
        Assert.Equal("Ann", m_Facade.Search("OutreachOrganizationContact", New Dictionary(Of String, String) From {{"OrganizationId", saved.Id}}).Single()("FirstName"))
        ' No site was entered, so no site record is written.
        Assert.Empty(m_Facade.Search("OutreachOrganizationSite", New Dictionary(Of String, String)))
    End Sub

    <Fact>
    Public Sub NewsKeepsOnlyWebAddresses()
        ' The view model enumerates its links directly. The fixture value that is not a web
        ' address is left out.
        Assert.Equal({"https://news.example.org/wic"}, New NewsLinksVM(m_Facade))
    End Sub

End Class
