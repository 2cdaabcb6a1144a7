Imports System.Windows.Controls

Partial Public Class JournalTransactionTransfers

End Class
