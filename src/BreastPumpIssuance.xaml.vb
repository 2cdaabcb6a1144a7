''' <summary>
''' Declares an empty class that adds no fields, methods or handlers.
''' </summary>
Class BreastPumpIssuanceView2
End Class
