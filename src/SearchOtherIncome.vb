Public Class SearchOtherIncome

End Class
