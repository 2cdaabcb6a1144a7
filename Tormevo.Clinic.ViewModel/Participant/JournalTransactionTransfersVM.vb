Imports System.Data
Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy

Namespace Global.Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' The journal transaction transfers screen: the stored journal transactions of type Transfer,
    ''' as a table with one column a field.
    ''' </summary>
    Public Class JournalTransactionTransfersVM
        Inherits ViewModelBase

        Public Sub New()
            Me.New(DataServicesFactory.GetDataFacade())
        End Sub

        Public Sub New(facade As DataFacadeProxy)
            Dim records = facade.Search("JournalTransaction", New Dictionary(Of String, String) From {{"TransactionType", "Transfer"}})
            Dim table As New DataTable("AccountJournals")
            For Each field As String In records.SelectMany(Function(r) r.Fields.Keys).Distinct()
                table.Columns.Add(field)
            Next
            For Each record As DataRecord In records
                Dim row As DataRow = table.NewRow()
                For Each field In record.Fields
                    row(field.Key) = field.Value
                Next
                table.Rows.Add(row)
            Next
            AccountJournals = table.DefaultView
        End Sub

        ''' <summary>The transfers, for the journal grid.</summary>
        Public ReadOnly Property AccountJournals As DataView

    End Class

End Namespace
