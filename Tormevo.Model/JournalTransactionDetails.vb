Namespace Tormevo.Model

    ''' <summary>The audit detail of a stored nutrition journal transaction.</summary>
    Public Class JournalTransactionDetailNutritional
        Public Property AuditReasonCode As String
        Public Property AuditReasonText As String
        Public Property SourceDescription As String
        Public Property IpAddress As String
    End Class

    ''' <summary>The contact of the journal transaction being made now.</summary>
    Public Class CurrentJournalTransactionDetail
        Public Property ServedBy As String
        Public Property ContactRemarks As String
    End Class

End Namespace
