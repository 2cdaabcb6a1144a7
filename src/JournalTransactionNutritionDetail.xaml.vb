Imports System.Windows.Controls

Partial Public Class JournalTransactionNutritionDetail

End Class
