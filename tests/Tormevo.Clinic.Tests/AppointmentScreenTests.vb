Imports System.IO
Imports Tormevo.Clinic.ViewModel
Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy
Imports Tormevo.ServerStandIn
Imports Xunit

''' <summary>
''' Starts the server stand-in with the reference lists of the appointment screens.
''' </summary>
Public Class AppointmentServerFixture
    Inherits StandInServerFixture

    Public Sub New()
        MyBase.New({"User|admin|pw|Administrator|Administrator", "User|clerk|pw|Clerk|Clerk",
                           "Clinic|101|North Clinic", "Staff|S1|Ann Berg", "StaffRole|R1|Nutritionist", "StaffRole|R2|Clerk",
                           "SlotInterval|15|15 minutes", "AppointmentType|CERT|Certification",
                           "NutritionEducationSubType|GRP|Group class", "NutritionEducationSubType|ONL|Online lesson", "AssetGroup|SCALE|Scales"})
    End Sub
End Class

Public Class AppointmentScreenTests
    Implements IClassFixture(Of AppointmentServerFixture)

    Private ReadOnly m_Facade As DataFacadeProxy

    Public Sub New(fixture As AppointmentServerFixture)
        m_Facade = fixture.Facade
    End Sub

    Private Function Record(ParamArray pairs As String()) As DataRecord
        Return New DataRecord With {.Fields = AppointmentScreens.Criteria(pairs)}
    End Function

    <Fact>
    Public Sub SlotTemplateShowsTheStoredDayAndDropsAStaffMemberWhenSlotsGoToARole()
        m_Facade.Save("SlotTemplate", Record("WeekDay", "Tuesday", "AssignedBy", "Staff", "LaborCategory", "S1", "LunchFrom", "12:00", "Clinic.101.Start", "08:00"))
        m_Facade.Save("SlotTemplate", Record("WeekDay", "Friday", "AssignedBy", "Role", "LaborCategory", "R1"))
        ' The day argument selects the Tuesday template; the Friday one saved beside it must not
        ' shape the fields asserted below.
        Dim vm As New AppointmentSlotTemplateViewModel(m_Facade, "Tuesday")

        Assert.True(vm.OP_DATA.Wics_staff_assignedByWICStaffRole)
        Assert.Equal("12:00", vm.OP_DATA.LUNCH_FROM)
        ' The key Clinic.101.Start is expected to give the start time of clinic 101, the fixture's
        ' only Clinic line, hence a single clinic entry.
        Assert.Equal("08:00", Assert.Single(vm.OP_DATA.CLINICS).CLINIC_START_TIME)
        Assert.Equal(1, vm.OP_DATA.Rank_list.Single(Function(r) r.CATEGORY_DESCRIPTION = "Nutritionist").COUNT)

        ' Switching the template to role assignment is expected to clear the staff member chosen
        ' before.
        vm.rolesCollectionChanged.Execute(Nothing)

        Assert.Null(vm.OP_DATA.Labor_category_nbr)
    End Sub

    <Fact>
    Public Sub AddingAnAppointmentTypeSavesItAndRefusesADuplicate()
        Dim vm As New ManageAppointmentTypes(m_Facade)
        Assert.Equal("Certification", Assert.Single(vm.AppointmentTypes).AppointmentTypeValue)

        vm.NewAppointmentTypeValue = "Breastfeeding Peer Visit"
        vm.AddAppointmentTypeCommand.Execute(Nothing)
        Assert.Contains("Breastfeeding Peer Visit", New ManageAppointmentTypes(m_Facade).AppointmentTypes.Select(Function(t) t.AppointmentTypeValue))

        ' This differs from the stored type only in case, yet it is still refused as a duplicate.
        vm.NewAppointmentTypeValue = "certification"
        vm.AddAppointmentTypeCommand.Execute(Nothing)
        Assert.Single(vm.ValidationErrors)
        ' Empty criteria make every stored AppointmentType record match, so one result shows the
        ' refused value was never saved.
        Assert.Single(m_Facade.Search("AppointmentType", New Dictionary(Of String, String)))
    End Sub

    <Fact>
    Public Sub AppointmentProfileShowsTheStoredProfileEditableOnlyByAnAdministrator()
        Dim saved As DataRecord = m_Facade.Save("AppointmentProfile", Record("Kind", "Custom"))
        LoginVM.CurrentUser = m_Facade.SignIn("clerk", "pw")
        Dim clerkView As New CustomAppointment(m_Facade)
        ' The clerk was signed in when clerkView was built and admin is signed in afterwards;
        ' clerkView still lacks change privileges, so they are fixed at construction.
        LoginVM.CurrentUser = m_Facade.SignIn("admin", "pw")

        Assert.Equal(saved.Id, clerkView.ProfileId)
        Assert.False(clerkView.HasChangePrivileges)
        Assert.True(New CustomAppointment(m_Facade).HasChangePrivileges)
        ' None of the profiles saved in this class is one the sub-type screen takes, so its
        ' ProfileId stays Nothing.
        Assert.Null(New SubTypeAppointment(m_Facade).ProfileId)
    End Sub

    <Fact>
    Public Sub NutritionEducationTypeChecksTheSubTypesItsProfileOffers()
        m_Facade.Save("AppointmentProfile", Record("Kind", "SystemDefinedNutritionEducation", "SubTypes", "ONL"))
        Dim vm As New SystemDefinedNutritionEducationAppointmentType(m_Facade)

        ' Both sub-types come from the reference list in its order; only ONL, named in the
        ' profile's SubTypes field, is checked.
        Assert.Equal({"GRP:False", "ONL:True"}, vm.NutritionEducationAppointmentTypeSubTypesList.Select(Function(s) s.AppointmentTypeSubTypeId & ":" & s.AddSubType))
    End Sub

End Class

Public Class DuplicateAppointmentsTests
    Implements IClassFixture(Of AppointmentServerFixture)

    Private ReadOnly m_Facade As DataFacadeProxy

    Public Sub New(fixture As AppointmentServerFixture)
        m_Facade = fixture.Facade
    End Sub

    <Fact>
    Public Sub OnlyAClientBookedTwiceOnOneDayIsListedAndBookingsWithoutClientAreNot()
        ' C1 has two bookings on one day and a third on the next, and C2 has one; the two bookings
        ' with an empty WicId fall on the same day but do not count as one client, so only Mia's
        ' two same-day bookings are expected.
        For Each booking As String() In {({"C1", "Mia", "2026-03-02T09:00"}), ({"C1", "Mia", "2026-03-02T14:00"}), ({"C2", "Ben", "2026-03-02T09:00"}), ({"C1", "Mia", "2026-03-03T09:00"}),
                                         ({"", "", "2026-03-02T10:00"}), ({"", "", "2026-03-02T11:00"})}
            m_Facade.Save("Appointment", New DataRecord With {.Fields = AppointmentScreens.Criteria("Clinic", "101", "WicId", booking(0), "FirstName", booking(1), "StartTime", booking(2))})
        Next
        m_Facade.Save("ClinicSetting", New DataRecord With {.Fields = AppointmentScreens.Criteria("ClinicId", "101", "CategoryId", "SAT")})

        Dim vm As New DuplicateAppointmentsViewModel(m_Facade, "101")

        Assert.Equal({"Mia", "Mia"}, vm.DuplicateAppointments.Select(Function(a) a.CLIENT_FIRST_NAME))
        ' The category of clinic 101 comes from its ClinicSetting record.
        Assert.Equal("SAT", vm._currentClinic.clinic_category_id)
    End Sub

End Class

Public Class AssetTemplateTests
    Implements IClassFixture(Of AppointmentServerFixture)

    Private ReadOnly m_Facade As DataFacadeProxy

    Public Sub New(fixture As AppointmentServerFixture)
        m_Facade = fixture.Facade
    End Sub

    <Fact>
    Public Sub EachAssetGroupIsATabWithItsStoredTemplatesAndTheScreenIsNotLeftBusy()
        m_Facade.Save("AssetTemplate", New DataRecord With {.Fields = AppointmentScreens.Criteria("GroupCode", "SCALE", "Name", "Infant scale")})

        Dim vm As New AssetTemplateManagementViewModel(m_Facade)

        ' The fixture has one AssetGroup line, SCALE, so there is one tab labelled with its
        ' description, and the template saved with GroupCode SCALE belongs to it.
        Dim group As AssetGroup = Assert.Single(vm.AssetGroups)
        Assert.Equal("Scales", group.GroupLabel)
        Assert.Equal("Infant scale", Assert.Single(group.Templates)("Name"))
        Assert.False(vm.IsBusy)
    End Sub

End Class
