''' <summary>
''' The namespace and class name must match the XAML x:Class value exactly.
''' </summary>
Public Class RePrintComplianceBuyFoodInstrumentsView

End Class
