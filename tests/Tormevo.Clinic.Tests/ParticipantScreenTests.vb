Imports System.IO
Imports Tormevo.Clinic.ViewModel
Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy
Imports Tormevo.ServerStandIn
Imports Xunit

''' <summary>
''' Starts the server stand-in with the reference lists of the participant and clinic screens.
''' </summary>
Public Class ParticipantServerFixture
    Implements IDisposable

    ''' <summary>
    ''' Each fixture instance gets its own temporary data file; Dispose deletes it.
    ''' </summary>
    Private ReadOnly m_DataFile As String = Path.GetTempFileName()
    Private ReadOnly m_Server As StandInServer

    Public ReadOnly Property Facade As DataFacadeProxy

    Public Sub New()
        ' Unlike the base fixture, this class writes its own data lines, one reference list row
        ' per line, holding the states, clinics, roles and codes the screens below pick from.
        File.WriteAllLines(m_DataFile, {"User|clerk|pw|Clerk|Clerk", "State|MN|Minnesota", "County|053|Hennepin",
                           "Clinic|101|North Clinic", "Clinic|201|South Clinic", "StaffRole|R1|Nutritionist", "StaffRole|R2|Clerk",
                           "ServiceContent|FOOD|Food benefits", "LocalAgency|LA1|North Agency",
                           "CommunicationDirection|IN|Incoming", "CommunicationType|LETTER|Letter", "AuditReason|COR|Correction"})
        ' The file is written before the server is built, because the server is handed only its
        ' path.
        m_Server = New StandInServer(m_DataFile)
        ' FreePort probes a loopback port that the server then binds; the facade below addresses
        ' the same port.
        Dim port As Integer = StandInServerFixture.FreePort()
        m_Server.Start(port)
        Facade = New DataFacadeProxy(New Uri(String.Format("http://localhost:{0}/", port)))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The server is stopped before the data file it was given is removed.
        m_Server.Dispose()
        File.Delete(m_DataFile)
    End Sub

End Class

''' <summary>
''' xUnit shares one ParticipantServerFixture, and so one server, among all tests of this class, so
''' records saved in one test stay visible to the others; a search without criteria that expects one
''' record relies on only one test writing that entity.
''' </summary>
Public Class ParticipantScreenTests
    Implements IClassFixture(Of ParticipantServerFixture)

    Private ReadOnly m_Facade As DataFacadeProxy

    Public Sub New(fixture As ParticipantServerFixture)
        m_Facade = fixture.Facade
    End Sub

    ''' <summary>
    ''' pairs alternate field name and value (for example "WicId", "W77"); Criteria turns them into
    ''' the record's fields, and the saved record is returned so its Id can be used later.
    ''' </summary>
    Private Function Save(entity As String, ParamArray pairs As String()) As DataRecord
        Return m_Facade.Save(entity, New DataRecord With {.Fields = AppointmentScreens.Criteria(pairs)})
    End Function

    <Fact>
    Public Sub AttendanceShowsTheDaySavesArrivalAndWantsAWicIdToSearch()
        Save("Appointment", "StartTime", "2024-03-05T09:30", "WicId", "W77", "LastName", "Berg", "FeeAdjustments", "9")
        ' currentDate is the appointment's day, so the view model lists exactly this appointment.
        Dim vm As New AttendanceAndIssuanceViewModel(m_Facade) With {.currentDate = New Date(2024, 3, 5)}
        Dim row As AttendanceAppointment = Assert.Single(vm.APPOINTMENTS)
        Assert.Equal("Berg", row.LAST_NAME)

        ' Running the add command on the row loads the stored FeeAdjustments text "9" into the row
        ' as the number 9.
        vm.addAppointmentsCommandR.Execute(row)
        Assert.Equal(9, row.SERVICE_FEE_ADJUSTMENTS)
        row.MARKED_ARRIVED = True
        row.APPOINTMENT_ISSUE_SERVICE_CONTENT.SERVICE_CONTENT_NBR = "FOOD"
        ' Saving writes the arrival flag as the text "True" and the chosen service content number
        ' as IssueCode.
        vm.saveAttendacneAndIssuanceChangesCommand.Execute(Nothing)
        Dim stored As DataRecord = Assert.Single(m_Facade.Search("Appointment", AppointmentScreens.Criteria("WicId", "W77")))
        Assert.Equal("True", stored("MarkedArrived"))
        Assert.Equal("FOOD", stored("IssueCode"))

        ' No WicId has been entered yet, so the search adds a single validation error instead of
        ' searching.
        vm.searchAppointmentsCommand.Execute(Nothing)
        Assert.Single(vm.ValidationErrors)
        ' The lower-case "w77" still finds the appointment stored as "W77".
        vm.SearchWicId = "w77"
        vm.searchAppointmentsCommand.Execute(Nothing)
        ' The search selects the same row object the view model already lists, not a copy of it.
        Assert.Same(row, vm.SelectedClinicSlot.ACTION_TARGET_CLINIC_SLOT.SELECTED_APPOINTMENT)
    End Sub

    <Fact>
    Public Sub StaffTrainingShowsTheClinicsRatingsStoresAChoiceAndRefusesAnUnknownId()
        ' Clinic 101 gets an IN_ADEQUATE rating for role R1, which the Nutritionist row must show
        ' once the clinic is chosen.
        Save("StaffTraining", "ClinicId", "101", "AgeGroup", "Adult", "LaborCategory", "R1", "Rating", "IN_ADEQUATE")
        Dim vm As New ManageStaffTrainingViewModel(m_Facade)
        ' "north" in lower case matches "North Clinic" but not "South Clinic", so the search view
        ' holds one clinic.
        vm.ClinicAgencySearchText = "north"
        vm.SearchClinicsByNameORAgency.Execute(Nothing)
        vm.ClinicNameAgencySelectionChangedCommand.Execute(Assert.Single(vm.ClinicsSearchView))
        Assert.True(vm.RolesList.Single(Function(r) r.DisplayName = "Nutritionist").IS_INADEQUATE)

        ' Only setting the flag is needed: the Clerk role (R2) is stored with rating ADEQUATE
        ' without a save command.
        vm.RolesList.Single(Function(r) r.DisplayName = "Clerk").IS_ADEQUATE = True
        Assert.Equal("ADEQUATE", Assert.Single(m_Facade.Search("StaffTraining", AppointmentScreens.Criteria("LaborCategory", "R2")))("Rating"))

        ' ID 999 is in no Clinic row, so the search adds an error and leaves the role list empty.
        vm.SearchClinicsById.Execute("999")
        Assert.Single(vm.ValidationErrors)
        Assert.Empty(vm.RolesList)
    End Sub

    <Fact>
    Public Sub AddressOffersTheStoredStatesChecksInEveryoneThereAndWantsAnAddress()
        ' Two identical participants share one address, so checking in by that address must create
        ' two check-ins.
        Save("Participant", "Address1", "12 Elm St", "Zip", "55401", "LastName", "Ortega")
        Save("Participant", "Address1", "12 Elm St", "Zip", "55401", "LastName", "Ortega")
        Dim vm As New NewFamilyViewModel(m_Facade)
        ' States holds the single State row, whose description Minnesota is exposed as
        ' Association.
        Assert.Equal("Minnesota", Assert.Single(vm.States).Association)

        ' No address has been entered yet, so the command adds a validation error and checks in no
        ' one.
        vm.CheckInbyAddressCommand.Execute(Nothing)
        Assert.Single(vm.ValidationErrors)

        ' The address is typed in lower case yet still matches the stored "12 Elm St".
        vm.Current.Address1 = "12 elm st"
        vm.Current.Zip = "55401"
        vm.CheckInbyAddressCommand.Execute(vm.Current)
        Assert.Empty(vm.ValidationErrors)
        Assert.Equal(2, m_Facade.Search("CheckIn", New Dictionary(Of String, String)).Count)

        ' Clearing resets Address1 to Nothing.
        vm.ClearAddressCommand.Execute(vm)
        Assert.Null(vm.Current.Address1)
    End Sub

    <Fact>
    Public Sub NewVisitShowsTheFamilysIncomeAndStoresAnIneligibilityWithItsReasonOnly()
        ' The income record is tied to the open visit through FamilyId F9; the total is Amount
        ' times TimesAYear, 1000 × 12 = 12000.
        Dim visit As DataRecord = Save("Visit", "Status", "Open", "FamilyId", "F9")
        Save("Income", "FamilyId", "F9", "Amount", "1000", "TimesAYear", "12")
        Dim vm As New NewVisitWizardViewModel(m_Facade)
        Assert.Equal(12000D, vm.TotalAnnualIncome)

        ' Without a reason the determination is refused with one error and nothing is stored.
        vm.DetermineIneligibilityCommand.Execute(Nothing)
        Assert.Single(vm.ValidationErrors)
        Assert.Empty(m_Facade.Search("EligibilityDetermination", New Dictionary(Of String, String)))

        vm.IneligibilityReason = "Over income"
        vm.DetermineIneligibilityCommand.Execute(Nothing)
        ' The stored determination points at the open visit through VisitId.
        Assert.Equal(visit.Id, Assert.Single(m_Facade.Search("EligibilityDetermination", New Dictionary(Of String, String)))("VisitId"))
    End Sub

    <Fact>
    Public Sub FamilyAssessmentContactShowsTheOpenVisitsParticipantAndSavesOnlyWithAName()
        Save("Visit", "Status", "Open", "ParticipantName", "Ann Berg")
        Dim vm As New FamilyAssessmentContactViewModel(m_Facade)
        ' The participant name is read from the open visit when the view model is built.
        Assert.Equal("Ann Berg", vm.DemographicsInstance.ParticipantName)

        vm.DemographicsInstance.ParticipantName = ""
        ' An empty name is refused with one error and no contact is stored.
        vm.SaveContactCommand.Execute(Nothing)
        Assert.Single(vm.ValidationErrors)

        vm.DemographicsInstance.ParticipantName = "Ann Berg-Ortega"
        vm.SaveContactCommand.Execute(Nothing)
        Assert.Equal("Ann Berg-Ortega", Assert.Single(m_Facade.Search("FamilyAssessmentContact", New Dictionary(Of String, String)))("ParticipantName"))
        ' LocalAgencyStatictics holds one entry per LocalAgency row, here only North Agency.
        Assert.Equal("North Agency", Assert.Single(New FamilyWorkFlowViewModel(m_Facade).LocalAgencyStatictics).Name)
    End Sub

    <Fact>
    Public Sub FiftyPercentAnalysisStoresEachChoiceAndRefusesACostThatIsNoAmount()
        Dim vm As New FiftyPercentAnalysisViewModel(m_Facade)
        ' Each call stores right away; two True choices leave the stored count at 2, and the False
        ' override is stored as "0".
        vm.AlternatePossibleInstancesChosen(True)
        vm.AlternatePossibleInstancesChosen(True)
        vm.FiftyPercentAnalysisOverrideChanged(False)
        vm.CostsChanged("120.50")
        ' "lots" is not an amount, so it adds the one validation error and the stored cost stays
        ' "120.50".
        vm.CostsChanged("lots")

        Assert.Single(vm.ValidationErrors)
        Dim stored As DataRecord = m_Facade.GetRecord("FiftyPercentAnalysis", vm.Analysis.Id)
        Assert.Equal("2", stored("AlternateInstancesChosen"))
        Assert.Equal("0", stored("Override"))
        Assert.Equal("120.50", stored("Costs"))
    End Sub

    <Fact>
    Public Sub JournalDetailShowsTheStoredAuditAndNoneForAnUnknownId()
        Dim stored As DataRecord = Save("JournalTransaction", "AuditReasonCode", "COR", "IpAddress", "10.0.0.7")
        Dim vm As New JournalTransactionNutritionDetailViewModel(m_Facade)
        ' The command takes the record's Id and loads its stored fields into
        ' EditableJournalTransactionDetail.
        vm.ShowTransactionCommand.Execute(stored.Id)
        Assert.Equal("10.0.0.7", vm.EditableJournalTransactionDetail.IpAddress)

        ' An unknown Id clears the shown detail to Nothing and adds one error.
        vm.ShowTransactionCommand.Execute("no-such-id")
        Assert.Null(vm.EditableJournalTransactionDetail)
        Assert.Single(vm.ValidationErrors)
    End Sub

    <Fact>
    Public Sub FolderHeaderShowsTheOpenVisitsParticipantAndFamilyOnEachScreenOpened()
        ' Ann and Liv share FamilyId F31; Ola has no family, so he must not appear among the
        ' family members.
        Dim ann As DataRecord = Save("Participant", "FirstName", "Ann", "LastName", "Berg", "FamilyId", "F31", "PersonStatus", "A")
        Save("Participant", "FirstName", "Liv", "LastName", "Berg", "FamilyId", "F31", "PersonIconType", "FemaleInfant")
        Save("Participant", "FirstName", "Ola", "LastName", "Dahl")
        ' The view model exists before the open visit is saved, so the header must be read when a
        ' screen is opened through the payload, not at construction.
        Dim vm As New ParticipantFolderShellVM(m_Facade)
        Save("Visit", "Status", "Open", "ParticipantId", ann.Id)
        vm.ShellNavigationPayload = New NavigationPayload With {.Destination = "IncomeOverviewView"}

        Assert.Equal("Ann Berg", vm.ParticipantName)
        Assert.Equal("A", vm.Participant("PersonStatus"))
        ' Members are sorted by first name because only their set, not their order, is checked.
        Assert.Equal({"Ann", "Liv"}, vm.FamilyMembers.Select(Function(m) m("FirstName")).OrderBy(Function(n) n))
    End Sub

    <Fact>
    Public Sub ChoosingATransferShowsItsAuditDetail()
        Save("JournalTransaction", "TransactionType", "Transfer", "AuditReasonText", "Moved clinic")
        Dim vm As New JournalTransactionTransfersVM(m_Facade)
        ' Setting SelectedJournal alone fills Detail with that journal's audit fields; no command
        ' runs.
        vm.SelectedJournal = vm.AccountJournals(vm.AccountJournals.Count - 1)
        Assert.Equal("Moved clinic", vm.Detail.EditableJournalTransactionDetail.AuditReasonText)
    End Sub

    <Fact>
    Public Sub CommunicationsSearchFindsByDirectionAndWantsACriterion()
        Save("Communication", "Direction", "IN", "CommunicationType", "LETTER")
        Save("Communication", "Direction", "OUT", "CommunicationType", "LETTER")
        Dim vm As New MyCommunicationsSearchViewModel(m_Facade)
        ' With no criterion set the search adds one validation error.
        vm.SearchCommand.Execute(Nothing)
        Assert.Single(vm.ValidationErrors)

        vm.DirectionCode = "IN"
        ' Only the record with Direction IN matches; the OUT letter is left out.
        vm.SearchCommand.Execute(Nothing)
        Assert.Equal("IN", Assert.Single(vm.Results)("Direction"))
    End Sub

    <Fact>
    Public Sub ConfigurationSettingsShowsTheStoredSettingsStoresAChangeAndRefusesABadLength()
        Save("ConfigurationSetting", "UtilizeFarmersMarket", "True", "EbtNumberLength", "9")
        Dim vm As New ConfigurationSettings(m_Facade)
        ' The stored text "True" is read back as the Boolean property.
        Assert.True(vm.UtilizeFarmersMarket)

        ' The change is stored as soon as the property is set; no save command is run.
        vm.VoidFIAfterForcePay = True
        ' "ten" is no number, so it adds an error and the stored length stays "9"; the single
        ' stored record also shows changes update the existing setting instead of adding one.
        vm.EbtNumberLength = "ten"
        Assert.Single(vm.ValidationErrors)
        Dim stored As DataRecord = Assert.Single(m_Facade.Search("ConfigurationSetting", New Dictionary(Of String, String)))
        Assert.Equal("True", stored("VoidFIAfterForcePay"))
        Assert.Equal("9", stored("EbtNumberLength"))
    End Sub

End Class
