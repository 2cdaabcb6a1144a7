Imports Tormevo.Clinic.ViewModel
Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy
Imports Xunit

''' <summary>The new family and journal transfer screens, through their view models.</summary>
Public Class RemainingViewsTests
    Implements IClassFixture(Of StandInServerFixture)

    Private ReadOnly m_Facade As DataFacadeProxy

    Public Sub New(fixture As StandInServerFixture)
        m_Facade = fixture.Facade
    End Sub

    Private Function Record(ParamArray pairs As String()) As DataRecord
        Return New DataRecord With {.Fields = AppointmentScreens.Criteria(pairs)}
    End Function

    <Fact>
    Public Sub CheckInAllChecksInOnlyTheParticipantsAtTheAddress()
        m_Facade.Save("Participant", Record("Name", "Ana", "Address1", "12 Elm St", "City", "Anoka", "Zip", "55303"))
        m_Facade.Save("Participant", Record("Name", "Bo", "Address1", "9 Oak Ave", "City", "Anoka", "Zip", "55303"))
        Dim vm As New NewFamilyVM(m_Facade)
        Assert.Equal("Minnesota", vm.States.Cast(Of Object)().First().Association)
        vm.Current.Address1 = "12 elm st"
        vm.Current.City = "Anoka"

        Assert.Equal(1, vm.CheckInByAddress(vm.Current))
        Assert.Equal("Ana", Assert.Single(m_Facade.Search("Participant", AppointmentScreens.Criteria("CheckedIn", "True")))("Name"))

        vm.ClearAddressCommand.Execute(vm)
        Assert.Equal(0, vm.CheckInByAddress(vm.Current))
    End Sub

    <Fact>
    Public Sub JournalTransfersListOnlyTransfers()
        m_Facade.Save("JournalTransaction", Record("TransactionType", "Transfer", "Amount", "40"))
        m_Facade.Save("JournalTransaction", Record("TransactionType", "Issuance", "Amount", "12"))

        Dim journals = New JournalTransactionTransfersVM(m_Facade).AccountJournals

        Assert.Equal("40", journals(0)("Amount"))
        Assert.Equal(1, journals.Count)
    End Sub

End Class
