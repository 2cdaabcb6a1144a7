Partial Friend Class MonthEndClosing
End Class


Partial Friend Class PerformAForwardSpend
End Class


''' <summary>
''' Only one declaration of a class may omit Partial; every other part of this class must keep it.
''' </summary>
Public Class RecordReserveorEncumbrance
End Class


Public Class ManageUnallocatedTransactions
End Class
