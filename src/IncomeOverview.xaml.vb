Partial Public Class IncomeOverviewView

End Class
