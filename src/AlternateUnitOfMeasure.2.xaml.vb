Public Class AlternateUnitOfMeasure

End Class
