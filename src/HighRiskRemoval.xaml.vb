Partial Public Class HighRiskRemovalView
End Class
