Public Class JournalTransactionTransfers

End Class
