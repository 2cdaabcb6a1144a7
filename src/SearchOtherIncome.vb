Partial Public Class SearchOtherIncome

End Class
