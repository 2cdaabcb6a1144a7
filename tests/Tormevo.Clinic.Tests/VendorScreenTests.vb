Imports System.IO
Imports Tormevo.Clinic.ViewModel
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy
Imports Tormevo.ServerStandIn
Imports Xunit

''' <summary>
''' A server stand-in of its own for the vendor screens: geographic areas and a vendor manager.
''' </summary>
Public Class VendorServerFixture
    Inherits StandInServerFixture

    Public Sub New()
        ' Reference entries are pipe-separated, giving the entity and then its code and text. The
        ' User entry is the one signed in below with vendor/vendor, and the lists give the choices
        ' the screens offer, such as two geographic areas and two program levels.
        MyBase.New({"GeographicArea|METRO|Metro area", "GeographicArea|RURAL|Rural counties", "ProgramLevel|STATE|State office", "ProgramLevel|CLINIC|Clinic", "User|vendor|vendor|Vendor Manager|VendorManager",
            "VendorMonitoringVisitType|ROUT|Routine", "Salutation|MR|Mr.", "PriceSurveyExceptionReason|OOS|Out of stock", "Region|R1|North region"})
    End Sub

    ''' <summary>Saves a record of the entity with the given name/value pairs.</summary>
    Public Function Add(entity As String, ParamArray fields As String()) As DataRecord
        Dim record As New DataRecord()
        ' Arguments come in name/value pairs. Stepping by two up to Length - 2 ignores a trailing
        ' name without a value, so ("A", "1", "B") sets only A.
        For i As Integer = 0 To fields.Length - 2 Step 2
            record(fields(i)) = fields(i + 1)
        Next
        ' The record returned by Save carries the Id the tests use to read it back.
        Return Facade.Save(entity, record)
    End Function
End Class

''' <summary>The vendor screens that share one server: peer groups, food basket, CMP and individual communications.</summary>
Public Class VendorScreenTests
    Implements IClassFixture(Of VendorServerFixture)

    ''' <summary>
    ''' One fixture serves the whole class, so records added by one test remain for the others; the
    ''' tests therefore read their own records back by Id.
    ''' </summary>
    Private ReadOnly m_Fixture As VendorServerFixture

    Public Sub New(fixture As VendorServerFixture)
        m_Fixture = fixture
    End Sub

    <Fact>
    Public Sub ChangingTheAreaSavesThePeerGroupAndAnUnknownAreaIsRefused()
        Dim saved As DataRecord = m_Fixture.Add("PeerGroup", "GeographicArea", "RURAL", "Type", "Supermarket")
        Dim vm As New DefinePeerGroupViewModel(m_Fixture.Facade)
        ' The constructor loads the peer group, showing its Type in UserMiddleName and its areas
        ' in the order of the reference data.
        Assert.Equal("Supermarket", vm.ContactProfile.UserMiddleName)
        Assert.Equal({"METRO", "RURAL"}, vm.ContactProfile.FranchiseLocations.Select(Function(a) a.CodeText))

        ' An unknown code leaves the area unchanged and adds one validation error.
        vm.ContactProfile.SelectLocation("XX")
        Assert.Equal("RURAL", vm.ContactProfile.GeographicArea)
        Assert.Single(vm.ValidationErrors)

        vm.ContactProfile.SelectLocation("METRO")
        ' ItemChanged saves the new area and clears PageIsDirty.
        vm.ItemChanged()
        Assert.Equal("METRO", m_Fixture.Facade.GetRecord("PeerGroup", saved.Id)("GeographicArea"))
        Assert.False(vm.PageIsDirty)
    End Sub

    <Fact>
    Public Sub ChoosingTheSectionLoadsTheItemsAndAnUndecidedChoiceClearsThem()
        m_Fixture.Add("FoodBasketItem", "Name", "Milk, 1 gallon")
        Dim vm As New FoodBasketAnalysisViewModel(m_Fixture.Facade)

        ' True loads every basket item. Nothing, the undecided choice, empties the list.
        vm.PopulateFoodBasketChosen(True)
        Assert.Equal("Milk, 1 gallon", Assert.Single(vm.FoodBasketItems)("Name"))

        vm.PopulateFoodBasketChosen(Nothing)
        Assert.Empty(vm.FoodBasketItems)
    End Sub

    <Fact>
    Public Sub AVendorManagerMayEditTheApplicationAndNoOneSignedInMayNot()
        Dim application As DataRecord = m_Fixture.Add("VendorApplication", "Status", "Pending")
        ' Permissions are worked out when the view model is built, so the user is signed in first,
        ' and a new view model is built after signing out.
        LoginVM.CurrentUser = m_Fixture.Facade.SignIn("vendor", "vendor")
        Dim vm As New VendorCMPViewModel(m_Fixture.Facade)
        Assert.Equal(application.Id, vm.VendorApplicationID)
        Assert.False(vm.Permissions.ReadOnly)

        LoginVM.CurrentUser = Nothing
        Assert.True(New VendorCMPViewModel(m_Fixture.Facade).Permissions.ReadOnly)
    End Sub

    <Fact>
    Public Sub PickingALevelSavesItAndAnUnknownLevelIsRefused()
        Dim vm As New VendorCommunicationIndividualViewModel(m_Fixture.Facade)
        ' Program levels keep the order of the reference data.
        Assert.Equal({"STATE", "CLINIC"}, vm.MaintenanceVendor.ProgramLevels.Select(Function(l) l.MaintenanceListId))

        ' "REGION" is not a program level, so it is refused and no communication is saved, leaving
        ' Id as Nothing.
        vm.UserDistributionListId = "REGION"
        Assert.Single(vm.ValidationErrors)
        Assert.Null(vm.Communication.Id)

        ' A known level clears the errors and saves the communication at once, with the level
        ' under SentByLevel.
        vm.UserDistributionListId = "CLINIC"
        Assert.Empty(vm.ValidationErrors)
        Assert.Equal("CLINIC", m_Fixture.Facade.GetRecord("VendorCommunication", vm.Communication.Id)("SentByLevel"))
    End Sub

End Class

''' <summary>
''' Each test builds its own server and signs in as the vendor manager, since the view model opens
''' the first waiting application.
''' </summary>
Public Class VendorApplicationTests
    Implements IDisposable

    ' A server of each test's own: the view model takes the first waiting application.
    Private ReadOnly m_Fixture As New VendorServerFixture()

    Public Sub New()
        ' CurrentUser is shared state, so it is set again for every test before its view model is
        ' built.
        LoginVM.CurrentUser = m_Fixture.Facade.SignIn("vendor", "vendor")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Fixture.Dispose()
    End Sub

    <Fact>
    Public Sub DenyNeedsAReasonThenSavesTheDenial()
        Dim application As DataRecord = m_Fixture.Add("VendorApplication", "Status", "Pending", "StoreName", "Corner Grocer")
        Dim vm As New VendorApplicationViewModel(m_Fixture.Facade)
        Assert.Equal("Corner Grocer", vm.Application("StoreName"))
        ' The signed-in vendor manager may edit this pending application.
        Assert.True(vm.CanEditApplicationData)

        ' Denying without a reason adds one error and leaves the status Pending.
        vm.ConfirmDenyCommand.Execute(Nothing)
        Assert.Single(vm.ValidationErrors)
        Assert.Equal("Pending", m_Fixture.Facade.GetRecord("VendorApplication", application.Id)("Status"))

        vm.RejectionReason = "Incomplete stock"
        vm.ConfirmDenyCommand.Execute(Nothing)
        Dim denied As DataRecord = m_Fixture.Facade.GetRecord("VendorApplication", application.Id)
        Assert.Equal("Denied", denied("Status"))
        Assert.Equal("Incomplete stock", denied("RejectionReason"))
    End Sub

    <Fact>
    Public Sub ThePacketIsSentOnlyAfterApproval()
        Dim application As DataRecord = m_Fixture.Add("VendorApplication", "Status", "Pending", "StoreName", "Lakeside Market")
        Dim vm As New VendorApplicationViewModel(m_Fixture.Facade)

        ' Before approval, sending the packet records nothing.
        vm.SendAuthorizationPacketCommand.Execute(Nothing)
        Assert.Null(m_Fixture.Facade.GetRecord("VendorApplication", vm.Application.Id)("AuthorizationPacketSent"))

        ' After approval, sending stamps today's date in yyyy-MM-dd form.
        vm.ConfirmApproveCommand.Execute(Nothing)
        vm.SendAuthorizationPacketCommand.Execute(Nothing)
        Dim sent As DataRecord = m_Fixture.Facade.GetRecord("VendorApplication", vm.Application.Id)
        Assert.Equal("Approved", sent("Status"))
        Assert.Equal(Date.Today.ToString("yyyy-MM-dd"), sent("AuthorizationPacketSent"))
    End Sub

    <Fact>
    Public Sub MarkingDoneWithoutSavingDropsTheChanges()
        m_Fixture.Add("VendorApplication", "Status", "Pending", "StoreName", "Hilltop Foods")
        Dim vm As New VendorApplicationViewModel(m_Fixture.Facade)
        ' The stored name is read before the in-memory change, so it can be compared afterwards.
        Dim storeName As String = m_Fixture.Facade.GetRecord("VendorApplication", vm.Application.Id)("StoreName")
        vm.Application("StoreName") = "Changed"

        ' Finishing without saving marks CheckItemDone = "Y" but drops the changed store name, so
        ' the stored one is kept.
        vm.CheckFinishWithoutSaveCommand.Execute(Nothing)
        Dim done As DataRecord = m_Fixture.Facade.GetRecord("VendorApplication", vm.Application.Id)
        Assert.Equal(storeName, done("StoreName"))
        Assert.Equal("Y", done("CheckItemDone"))
    End Sub

End Class
