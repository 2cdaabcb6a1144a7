Partial Public Class RiskCodeMaintenance
    Inherits ViewBase

End Class
