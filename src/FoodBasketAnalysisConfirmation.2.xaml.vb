''' <summary>
''' Other parts of this class must keep Public or omit access.
''' </summary>
Public Class FoodBasketAnalysisConfirmation
End Class
