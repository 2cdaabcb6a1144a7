Imports System.IO
Imports Tormevo.Clinic.ViewModel
Imports Tormevo.Clinic.ViewModel.Common
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.ProxyService
Imports Xunit

''' <summary>The remaining vendor screens (after the application screens), each on a server of its own.</summary>
Public Class VendorScreenMoreTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance of the class for every test, so each test gets a fresh server
    ''' holding only the fixture's reference data, and Dispose shuts it down.
    ''' </summary>
    Private ReadOnly m_Fixture As New VendorServerFixture()

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Fixture.Dispose()
    End Sub

    ''' <summary>
    ''' An empty criteria dictionary matches every record of the entity, so this returns all of
    ''' them.
    ''' </summary>
    Private Function All(entity As String) As List(Of DataRecord)
        Return m_Fixture.Facade.Search(entity, New Dictionary(Of String, String))
    End Function

    <Fact>
    Public Sub AMonitoringVisitNeedsADateNotAfterTodayBeforeItIsSaved()
        Dim vm As New VendorMonitoringVisitViewModel(m_Fixture.Facade)
        ' The visit types come from the fixture's reference data, which holds only ROUT.
        Assert.Equal("ROUT", Assert.Single(vm.SelectedVendorMonitoringVisit.vis_type).ListItemID)
        vm.SelectedVendorMonitoringVisit.vis_typ_cd = "ROUT"
        ' Tomorrow is after today, so the save below is refused and nothing is stored.
        vm.SelectedVendorMonitoringVisit.visit_dt = Date.Today.AddDays(1)

        vm.SaveCommand.Execute(Nothing)
        Assert.Single(vm.ValidationErrors)
        Assert.Empty(All("VendorMonitoringVisit"))
        ' The print command also refuses the future date, and its error joins the save's, giving
        ' two.
        vm.PrintDocumentsCommand.Execute(Nothing)
        Assert.Equal(2, vm.ValidationErrors.Count)

        ' Today itself is allowed. The saved record stores vis_typ_cd under the VisitType field.
        vm.SelectedVendorMonitoringVisit.visit_dt = Date.Today
        vm.SaveCommand.Execute(Nothing)
        Assert.Equal("ROUT", Assert.Single(All("VendorMonitoringVisit"))("VisitType"))
    End Sub

    <Fact>
    Public Sub AnOwnerOfAnExistingNameIsLinkedToTheContactTheUserChooses()
        ' A stored contact carries the full name the test types below, while the vendor has no
        ' owner yet.
        Dim existing As DataRecord = m_Fixture.Add("VendorContact", "FirstName", "Ann", "LastName", "Lee")
        m_Fixture.Add("Vendor", "StoreName", "Corner Grocer")
        Dim vm As New VendorOwnerViewModel(m_Fixture.Facade)
        ' The view model opens the first stored vendor.
        Assert.Equal("Corner Grocer", vm.SelectedVendorOwner.store_nm)
        vm.SelectedVendorOwner.cntc_firstname = "Ann"

        ' With only a first name the owner is refused, with one error and no navigation.
        vm.SaveCommand.Execute(Nothing)
        Assert.Single(vm.ValidationErrors)

        vm.SelectedVendorOwner.cntc_lastname = "Lee"
        vm.SaveCommand.Execute(Nothing)
        ' A full name matching a stored contact is not saved directly; NavigationManager moves to
        ' the duplicate page, whose data context lists the candidates.
        Assert.Equal("VendorOwnerDuplicateFound", NavigationManager.CurrentPage.Destination)
        Dim duplicates As VendorOwnerDuplicateViewModel = NavigationManager.CurrentPage.DataContext
        ' Two rows are listed: the typed owner and, at index 1, the stored contact with that name.
        Assert.Equal(2, duplicates.ClientContactsData.Count)

        Dim warnings As New List(Of StatusMessageEventArgs)
        ' PublisherThread makes the warning arrive during the save call, so it can be counted
        ' right after.
        EventAggregatorservice.EventService.GetEvent(Of StatusMessageEvent)().Subscribe(AddressOf warnings.Add, Microsoft.Practices.Composite.Presentation.Events.ThreadOption.PublisherThread, True)
        ' Saving with no row chosen publishes one warning and leaves the vendor without an owner.
        duplicates.SaveCommand.Execute(Nothing)
        Assert.Equal(StatusMessageTypeEnum.Warning, Assert.Single(warnings).StatusMessageType)
        Assert.Null(All("Vendor").Single()("OwnerContactId"))

        duplicates.SelectedClientContactsDataItem = duplicates.ClientContactsData(1)
        duplicates.SaveCommand.Execute(Nothing)
        ' Choosing the stored contact links its Id as owner without creating another contact, so
        ' there is still only one.
        Assert.Equal(existing.Id, All("Vendor").Single()("OwnerContactId"))
        Assert.Single(All("VendorContact"))
    End Sub

    <Fact>
    Public Sub AnOwnerTickedAsANewContactIsSavedAsANewRecord()
        ' This contact is the vendor's current owner; the test checks that it is left untouched.
        Dim current As DataRecord = m_Fixture.Add("VendorContact", "FirstName", "Ben", "LastName", "Cole")
        m_Fixture.Add("VendorContact", "FirstName", "Ann", "LastName", "Lee")
        m_Fixture.Add("Vendor", "StoreName", "Corner Grocer", "OwnerContactId", current.Id)
        Dim vm As New VendorOwnerViewModel(m_Fixture.Facade)
        vm.SelectedVendorOwner.cntc_firstname = "Ann"
        vm.SelectedVendorOwner.cntc_lastname = "Lee"
        vm.SaveCommand.Execute(Nothing)
        Dim duplicates As VendorOwnerDuplicateViewModel = NavigationManager.CurrentPage.DataContext
        ' IsNewContactProperty is a dependency property. When it is True, saving stores the typed
        ' owner as a third contact and points the vendor at it, while the previous owner's record
        ' keeps its name.
        duplicates.SetValue(VendorOwnerDuplicateViewModel.IsNewContactProperty, True)

        duplicates.SaveCommand.Execute(Nothing)

        Assert.Equal(3, All("VendorContact").Count)
        Assert.Equal("Ben", m_Fixture.Facade.GetRecord("VendorContact", current.Id)("FirstName"))
        Assert.NotEqual(current.Id, All("Vendor").Single()("OwnerContactId"))
    End Sub

    <Fact>
    Public Sub ASavedVendorKeepsItsPlaceSoTheScreensOpenItAgain()
        m_Fixture.Add("Vendor", "StoreName", "Corner Grocer")
        m_Fixture.Add("Vendor", "StoreName", "Lakeside Market")
        Dim vm As New VendorOwnerViewModel(m_Fixture.Facade)
        vm.SelectedVendorOwner.cntc_lastname = "Lee"

        ' Saving must not move this vendor behind the second one: a new view model again opens the
        ' first vendor.
        vm.SaveCommand.Execute(Nothing)

        Assert.Equal("Corner Grocer", New VendorOwnerViewModel(m_Fixture.Facade).SelectedVendorOwner.store_nm)
    End Sub

    <Fact>
    Public Sub ATypedCostIsSavedAndTextThatIsNoPriceIsCounted()
        Dim item As DataRecord = m_Fixture.Add("PriceSurveyItem", "ItemNumber", "17", "ItemName", "Milk", "Cost", "3.10")
        Dim vm As New VendorPriceSurveysViewModel(m_Fixture.Facade)
        ' One row is shown for each PriceSurveyItem record; there is only one here.
        Dim row As PriceSurveyItem = Assert.Single(vm.Results)

        ' Text that does not read as a price raises error_count and leaves the stored cost at
        ' 3.10.
        row.cost = "cheap"
        Assert.Equal(1, row.error_count)
        Assert.Equal("3.10", m_Fixture.Facade.GetRecord("PriceSurveyItem", item.Id)("Cost"))

        ' A valid price is written to the server as soon as it is set, with no save command.
        row.cost = "2.49"
        Assert.Equal("2.49", m_Fixture.Facade.GetRecord("PriceSurveyItem", item.Id)("Cost"))

        ' Check all writes Checked = "Y" to each item's record; uncheck all clears IsChecked on
        ' the rows.
        vm.CheckAllCommand.Execute(Nothing)
        Assert.Equal("Y", m_Fixture.Facade.GetRecord("PriceSurveyItem", item.Id)("Checked"))
        vm.UncheckAllCommand.Execute(Nothing)
        Assert.False(row.IsChecked)
    End Sub

    <Fact>
    Public Sub TheTrainingScheduleShowsTheComingTrainingsEarliestFirst()
        m_Fixture.Add("VendorTraining", "TrainingDate", Date.Today.AddDays(9).ToString("yyyy-MM-dd"), "Location", "Annex")
        m_Fixture.Add("VendorTraining", "TrainingDate", Date.Today.AddDays(-3).ToString("yyyy-MM-dd"), "Location", "Past")
        m_Fixture.Add("VendorTraining", "TrainingDate", Date.Today.ToString("yyyy-MM-dd"), "Location", "Main hall")
        Dim vm As New VendorAuthorizationTrainingScheduleViewModel(m_Fixture.Facade)
        ' The training three days ago is dropped, today's is kept, and the rest are ordered by
        ' date ascending, so the training dated today comes before the one nine days ahead.
        Assert.Equal({"Main hall", "Annex"}, vm.Results.Cast(Of System.Data.DataRowView)().Select(Function(r) r("Location")))
    End Sub

    <Fact>
    Public Sub AnExceptionReasonOfTheListIsSavedWithTheKit()
        Dim kit As DataRecord = m_Fixture.Add("PriceSurveyKit", "CatalogId", "K-9")
        Dim vm As New VendorPriceSurveyExceptionReasonViewModel(m_Fixture.Facade)
        ' The view model loads the first kit and shows its CatalogId as catl_id.
        Assert.Equal("K-9", vm.catl_id)

        ' "XX" is not in the PriceSurveyExceptionReason list of the fixture; "OOS" is, so only the
        ' second save reaches the kit's record.
        vm.vendr_svy_resn_cd = "XX"
        vm.SaveCommand.Execute(Nothing)
        Assert.Single(vm.ValidationErrors)

        vm.vendr_svy_resn_cd = "OOS"
        vm.SaveCommand.Execute(Nothing)
        Assert.Equal("OOS", m_Fixture.Facade.GetRecord("PriceSurveyKit", kit.Id)("ExceptionReason"))
    End Sub

    <Fact>
    Public Sub APrintIsRecordedOnlyForAChosenDocument()
        Dim vm As New VendorPrintVerificationViewModel(m_Fixture.Facade)
        ' With no document chosen, printing is refused and nothing is recorded.
        vm.PrintCommand.Execute(Nothing)
        Assert.Single(vm.ValidationErrors)
        Assert.Empty(All("VendorPrintVerification"))

        vm.SelectedLabOrder.lab_panel_cd = "AUTH"
        vm.PrintCommand.Execute(Nothing)
        Assert.Equal("AUTH", Assert.Single(All("VendorPrintVerification"))("Document"))
    End Sub

    <Fact>
    Public Sub TheTickedViolationsOfTheClientFoundAreChosen()
        m_Fixture.Add("VendorViolation", "ClientNumber", "C1", "ProgramId", "P1", "ViolationType", "Overcharge")
        m_Fixture.Add("VendorViolation", "ClientNumber", "C2", "ProgramId", "P1", "ViolationType", "Substitution")
        Dim vm As New VendorViolationChoicesViewModel(m_Fixture.Facade)
        ' A blank client number is refused before any search.
        vm.SearchClientSingleCommand.Execute(" ")
        Assert.Single(vm.ValidationErrors)

        ' The search keeps only the violations with that client number, so one of the two matches.
        vm.SearchClientSingleCommand.Execute("C1")
        Dim found As ViolationChoice = Assert.Single(vm.Results)
        ' Copying with nothing ticked is refused, leaving one error.
        vm.CopyResultsSingleCommand.Execute(Nothing)
        Assert.Single(vm.ValidationErrors)

        found.IsChecked = True
        ' Ticked results get Chosen = "Y" on their own records.
        vm.CopyResultsSingleCommand.Execute(Nothing)
        Assert.Equal("Y", m_Fixture.Facade.GetRecord("VendorViolation", found.Record.Id)("Chosen"))
    End Sub

    <Fact>
    Public Sub TheFolderShowsNewestEventsFirstAndSortsOnRequest()
        Dim vendor As DataRecord = m_Fixture.Add("Vendor", "StoreName", "Lakeside Market")
        m_Fixture.Add("VendorEvent", "VendorId", vendor.Id, "EventDate", "2023-01-05", "Description", "Authorized")
        m_Fixture.Add("VendorEvent", "VendorId", vendor.Id, "EventDate", "2024-03-01", "Description", "Monitored")
        m_Fixture.Add("VendorEvent", "VendorId", "other", "EventDate", "2024-06-01", "Description", "Other store")
        Dim vm As New VendorFolder(m_Fixture.Facade)
        ' Only events whose VendorId is the vendor's are listed, newest EventDate first:
        ' 2024-03-01 comes before 2023-01-05, and the other store's event is left out.
        Assert.Equal({"Monitored", "Authorized"}, vm.VendorEvents.Select(Function(e) e.Description))

        ' SortGrid(True) re-sorts by date ascending.
        vm.SortGrid(True)
        Assert.Equal({"Authorized", "Monitored"}, vm.VendorEvents.Select(Function(e) e.Description))
    End Sub

    <Fact>
    Public Sub MonitoringTasksNameTheirRegionAndKeepAnUnknownCode()
        m_Fixture.Add("LocalAgencyMonitoringTask", "Region", "R1", "LocalAgency", "LA9", "StartOn", "2024-02-01", "Status", "Open")
        Dim vm As New LocalAgencyMonitoringResultsViewModel(m_Fixture.Facade)
        Dim task As MonitoringTask = Assert.Single(vm.LocalAgencyMonitoringTaskList)
        ' A region code found in the reference data is shown as "name (code)". The agency code has
        ' no entry, so it is shown as the code alone.
        Assert.Equal("North region (R1)", task.RegionNameAndId)
        Assert.Equal("LA9", task.AgencyNameAndId)
    End Sub

    <Fact>
    Public Sub TheVendorFolderListsItsOwnEventsNewestFirstUntilSortedByDate()
        Dim vendor As DataRecord = m_Fixture.Add("Vendor", "StoreName", "Corner Grocer")
        m_Fixture.Add("VendorEvent", "VendorId", vendor.Id, "EventDate", "2024-01-05", "Description", "Applied")
        m_Fixture.Add("VendorEvent", "VendorId", vendor.Id, "EventDate", "2024-03-01", "Description", "Authorized")
        m_Fixture.Add("VendorEvent", "VendorId", "other", "EventDate", "2024-02-01", "Description", "Other store")
        Dim vm As New VendorFolder(m_Fixture.Facade)
        ' The other store's event is left out even though its date lies between the two listed
        ' ones.
        Assert.Equal({"Authorized", "Applied"}, vm.VendorEvents.Select(Function(e) e.Description))

        vm.SortGrid(True)
        Assert.Equal({"Applied", "Authorized"}, vm.VendorEvents.Select(Function(e) e.Description))
    End Sub

    <Fact>
    Public Sub AnUploadedFileIsSavedAndAMissingOneIsReported()
        ' A temporary file with known content; the Finally block deletes it even when an assertion
        ' fails.
        Dim path As String = IO.Path.GetTempFileName()
        File.WriteAllText(path, "milk;2.49")
        Try
            ' The function supplies a path to a file that does not exist. The command run with
            ' Nothing leads to the error popup, with only Go back offered and nothing uploaded.
            Dim vm As New UploadFilePopupViewModel(m_Fixture.Facade, Function() path & ".missing")
            vm.ShowUploadFileCommand.Execute(Nothing)
            Assert.True(vm.ImportFilePopupViewModel.ErrorImageVisible)
            Assert.EndsWith("images/Error.png", vm.ImportFilePopupViewModel.PopupImageSource)
            Assert.True(vm.ImportFilePopupViewModel.GoBackButtonVisible)
            Assert.False(vm.ImportFilePopupViewModel.ContinueButtonVisible)
            Assert.Empty(All("VendorQuoteUpload"))

            ' Given a real path, the file is uploaded, stored as Base64 in the record's Content
            ' field, and the import popup is opened with Continue visible.
            vm.ShowUploadFileCommand.Execute(path)
            Assert.Equal("ImportFilePopupView", NavigationManager.CurrentPage.Destination)
            Assert.True(vm.ImportFilePopupViewModel.ContinueButtonVisible)
            Assert.Equal("milk;2.49", Text.Encoding.UTF8.GetString(Convert.FromBase64String(All("VendorQuoteUpload").Single()("Content"))))
        Finally
            File.Delete(path)
        End Try
    End Sub

End Class
