Public Class RiskCodeMaintenance

End Class
