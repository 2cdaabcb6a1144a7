Public Class IssuedFormula

End Class
