Public Class JournalTransactionNutritionDetail

End Class
