Partial Public Class LocalAgencyMonitoringResultsView
    Inherits View.ViewBase

End Class
