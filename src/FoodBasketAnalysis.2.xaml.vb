''' <summary>
''' Only this declaration may omit Partial; other parts must include it.
''' </summary>
Public Class FoodBasketAnalysis

End Class
