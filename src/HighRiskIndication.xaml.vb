Partial Public Class HighRiskIndicationView
End Class
