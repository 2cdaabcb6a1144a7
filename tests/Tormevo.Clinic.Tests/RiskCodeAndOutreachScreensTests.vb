Imports System.Data
Imports System.IO
Imports Tormevo.Clinic.ViewModel
Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy
Imports Tormevo.ServerStandIn
Imports Xunit

''' <summary>
''' The server stand-in with the reference lists of the risk code, data item correction, news item and outreach campaign screens.
''' </summary>
Public Class RiskCodeAndOutreachServerFixture
    Inherits StandInServerFixture

    ''' <summary>
    ''' Besides the risk codes, the data pairs two UpdateDataItem rows with the Gender list, and
    ''' holds one NewsLink row.
    ''' </summary>
    Public Sub New()
        MyBase.New({"RiskCode|101|Underweight", "RiskCode|211|Elevated blood lead levels",
            "UpdateDataItem|200044|Gender", "UpdateDataItem|200047|Date of Birth", "Gender|F|Female", "Gender|M|Male",
            "NewsLink|https://news.example.org/wic|News"})
    End Sub
End Class

Public Class RiskCodeAndOutreachScreensTests
    Implements IClassFixture(Of RiskCodeAndOutreachServerFixture)

    Private ReadOnly m_Facade As DataFacadeProxy

    Public Sub New(fixture As RiskCodeAndOutreachServerFixture)
        m_Facade = fixture.Facade
    End Sub

    ''' <summary>
    ''' fields alternates name and value, so it needs an even count; with an odd count fields(i + 1)
    ''' runs past the end.
    ''' </summary>
    Private Function Save(entity As String, ParamArray fields As String()) As DataRecord
        Dim record As New DataRecord()
        For i As Integer = 0 To fields.Length - 1 Step 2
            record(fields(i)) = fields(i + 1)
        Next
        Return m_Facade.Save(entity, record)
    End Function

    <Fact>
    Public Sub RiskCodesComeFromTheReferenceTableWithTheirDescriptions()
        Dim vm As New RiskCodeMaintenanceVM(m_Facade)
        ' Risk codes keep the reference list's order.
        Assert.Equal({"101", "211"}, vm.RiskCodes.Select(Function(c) c.Code))

        Assert.Equal("Elevated blood lead levels", ReferenceTables.DescriptionOf("RiskCode", "211"))
        ' An unknown code gives the code itself instead of a description.
        Assert.Equal("999", ReferenceTables.DescriptionOf("RiskCode", "999"))
    End Sub

    <Fact>
    Public Sub OpeningRiskCodesKeepsTheReferenceTableListOfTheSameServer()
        Save("ReferenceTable", "Name", "DietCode", "Description", "Diet codes")
        ' The list is built before a second view model connects to the same server through a new
        ' proxy, and must still show the table saved above.
        Dim list As New ReferenceTableListVM(m_Facade)

        Dim riskCodes As New RiskCodeMaintenanceVM(New DataFacadeProxy(m_Facade.ServerAddress))

        Assert.Equal("DietCode", Assert.Single(list.Tables.RefTableList).RefTableName)
    End Sub

    <Fact>
    Public Sub DataItemCorrectionNeedsAParticipantThenIsSavedAndLogged()
        Dim vm As New UpdateDataItemsVM(m_Facade)
        ' For item 200044, Values holds the Gender list's codes.
        vm.SelectedDataItem = vm.DataItems.Single(Function(i) i.AppPermissionCode2 = 200044)
        Assert.Equal({"F", "M"}, vm.Values.Select(Function(v) v.Code))
        vm.NewValue = "F"
        vm.SaveCommand.Execute(Nothing)
        ' Without a participant ID the save is refused with this message and no correction is
        ' stored.
        Assert.Equal("Enter the participant ID.", Assert.Single(vm.ValidationErrors))
        Assert.Empty(m_Facade.Search("ParticipantDataCorrection", New Dictionary(Of String, String)))

        vm.ParticipantID = "1001"
        vm.SaveCommand.Execute(Nothing)
        vm.SelectedDataItem = vm.DataItems.Single(Function(i) i.AppPermissionCode2 = 200047)
        vm.NewDate = New Date(2020, 5, 4)
        ' The date item is stored as yyyy-MM-dd text, so 4 May 2020 becomes "2020-05-04".
        vm.SaveCommand.Execute(Nothing)

        ' The successful saves leave no validation errors, so the earlier one has been cleared.
        Assert.Empty(vm.ValidationErrors)
        Assert.Equal({"F", "2020-05-04"}, m_Facade.Search("ParticipantDataCorrection", New Dictionary(Of String, String) From {{"ParticipantID", "1001"}}).Select(Function(r) r("Value")))
        ' Status begins with the first successful save's message; the later save does not replace
        ' it.
        Assert.StartsWith("Participant 1001: Gender set to F.", vm.Status)
    End Sub

    <Fact>
    Public Sub NewsItemShowsTheLatestItemWithAReadableDate()
        Save("NewsItem", "ArticleDate", "2024-01-05", "VolumeNumber", "1", "Title", "Winter classes")
        Save("NewsItem", "ArticleDate", "2024-03-01", "VolumeNumber", "2", "Title", "Farmers markets open")
        ' "March 2025" is not a yyyy-MM-dd date, so the latest readable article, volume 2 of
        ' 2024-03-01, is the one shown.
        Save("NewsItem", "ArticleDate", "March 2025", "VolumeNumber", "3", "Title", "Undated")

        Dim vm As New NewsItemVM(m_Facade)

        Assert.Equal("2", vm.VolumeNumber)
        Assert.Equal("Farmers markets open", vm.Title)
        Assert.Equal({"https://news.example.org/wic"}, vm)
    End Sub

    <Fact>
    Public Sub ChoosingAnOutreachCampaignOpensItsActivities()
        Save("OutreachCampaign", "CampaignName", "Spring fair")
        Dim clinicDrive As DataRecord = Save("OutreachCampaign", "CampaignName", "Clinic drive")
        Save("OutreachCampaignActivity", "CampaignId", clinicDrive.Id, "Activity", "Flyers", "Result", "40 calls")
        Dim vm As New OutreachCampaignManagementVM(m_Facade)
        ' NavigationManager.CurrentPage is shared state, captured so the next step can show that
        ' nothing navigated.
        Dim shownBefore As ShellNavigationPayload = NavigationManager.CurrentPage

        ' A plain name that is not an entry of SearchResults leaves the current page as it was.
        vm.SelectedCampaign = "Clinic drive"
        Assert.Same(shownBefore, NavigationManager.CurrentPage)

        ' SearchResults(1) is the second saved campaign, Clinic drive, whose activity is tied to
        ' it through CampaignId.
        vm.SelectedCampaign = vm.SearchResults(1)
        Assert.Equal("OutreachCampaignDetailView", NavigationManager.CurrentPage.Destination)
        Dim detail As OutreachCampaignDetailVM = NavigationManager.CurrentPage.DataContext
        Assert.Equal("Flyers", Assert.Single(detail.ActivityResults.Cast(Of DataRowView)())("Activity"))
    End Sub

    <Fact>
    Public Sub ReferralMapReadsTheContactsAddressesOnPageLoadAndTellsTheMap()
        Save("ReferralContact", "AddressLine1", "12 Elm St", "City", "Salem", "State", "OR", "PostalCode", "97301")
        Save("ReferralContact", "City", "Bend")
        Dim published As New List(Of String)
        ' Every address string published on ReferralMapChangedEvent is collected so the test can
        ' check what the map was told.
        EventAggregatorservice.EventService.GetEvent(Of Events.ParticipantServices.ReferralMapChangedEvent)().Subscribe(AddressOf published.Add)

        Dim vm As New ReferralContactMapVM(m_Facade)
        ' The constructor reads no contacts; they are loaded only when the page-loaded event is
        ' raised.
        Assert.Empty(vm.Locations)
        vm.RaisePageLoadedEvent()

        ' Address parts are joined as "line, city, state postal code"; the second contact has only
        ' a city, so it becomes just "Bend".
        Assert.Equal({"12 Elm St, Salem, OR 97301", "Bend"}, vm.Locations)
        ' All locations go out in one event, joined with "&".
        Assert.Equal("12 Elm St, Salem, OR 97301&Bend", Assert.Single(published))
    End Sub

End Class
