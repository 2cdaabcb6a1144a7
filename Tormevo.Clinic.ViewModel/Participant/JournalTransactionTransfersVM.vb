Imports System.Data
Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy

Namespace Global.Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' The journal transaction transfers screen: the stored journal transactions of type Transfer,
    ''' as a table with one column a field (and their Id); choosing one shows its detail.
    ''' </summary>
    Public Class JournalTransactionTransfersVM
        Inherits ViewModelBase

#Region "Fields"
        Private m_SelectedJournal As DataRowView
#End Region

        Public Sub New()
            Me.New(DataServicesFactory.GetDataFacade())
        End Sub

        Public Sub New(facade As DataFacadeProxy)
            Detail = New JournalTransactionNutritionDetailViewModel(facade)
            Dim records = facade.Search("JournalTransaction", New Dictionary(Of String, String) From {{"TransactionType", "Transfer"}})
            Dim table As New DataTable("AccountJournals")
            table.Columns.Add("Id")
            For Each field As String In records.SelectMany(Function(r) r.Fields.Keys).Distinct()
                table.Columns.Add(field)
            Next
            For Each record As DataRecord In records
                Dim row As DataRow = table.NewRow()
                row("Id") = record.Id
                For Each field In record.Fields
                    row(field.Key) = field.Value
                Next
                table.Rows.Add(row)
            Next
            AccountJournals = table.DefaultView
        End Sub

        ''' <summary>The transfers, for the journal grid.</summary>
        Public ReadOnly Property AccountJournals As DataView

        ''' <summary>The audit detail of the chosen transfer.</summary>
        Public ReadOnly Property Detail As JournalTransactionNutritionDetailViewModel

        ''' <summary>The transfer chosen in the grid; choosing one shows its detail.</summary>
        Public Property SelectedJournal As DataRowView
            Get
                Return m_SelectedJournal
            End Get
            Set(value As DataRowView)
                m_SelectedJournal = value
                If value IsNot Nothing Then Detail.ShowTransactionCommand.Execute(value("Id"))
            End Set
        End Property

    End Class

End Namespace
