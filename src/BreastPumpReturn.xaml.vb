''' <summary>
''' Declares an empty class that adds no state, methods or handlers.
''' </summary>
Class BreastPumpReturn

End Class
