Partial Public Class ReportsMaintenanceView
    Inherits ViewBase

End Class
