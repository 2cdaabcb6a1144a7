Partial Public Class ReportsMaintenanceView
    Inherits ViewBase

End Class

''' <summary>
''' Friend access keeps this member-less class visible only inside its assembly.
''' </summary>
Friend Class ReportsMaintenance

End Class
