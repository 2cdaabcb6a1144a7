Imports Tormevo.Clinic.ViewModel
Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy
Imports Xunit

''' <summary>The journal transfer screen, through its view model.</summary>
Public Class RemainingViewsTests
    Implements IClassFixture(Of StandInServerFixture)

    ''' <summary>
    ''' This class has its own fixture instance, so only the journals saved here are on its server.
    ''' </summary>
    Private ReadOnly m_Facade As DataFacadeProxy

    Public Sub New(fixture As StandInServerFixture)
        m_Facade = fixture.Facade
    End Sub

    ''' <summary>
    ''' pairs alternate field name and value; the record is built but not saved.
    ''' </summary>
    Private Function Record(ParamArray pairs As String()) As DataRecord
        Return New DataRecord With {.Fields = AppointmentScreens.Criteria(pairs)}
    End Function

    <Fact>
    Public Sub JournalTransfersListOnlyTransfers()
        m_Facade.Save("JournalTransaction", Record("TransactionType", "Transfer", "Amount", "40"))
        m_Facade.Save("JournalTransaction", Record("TransactionType", "Issuance", "Amount", "12"))

        ' Of the two saved journals only the Transfer one is listed, so the Issuance record with
        ' amount 12 must not appear.
        Dim journals = New JournalTransactionTransfersVM(m_Facade).AccountJournals

        Assert.Equal("40", journals(0)("Amount"))
        Assert.Equal(1, journals.Count)
    End Sub

End Class
