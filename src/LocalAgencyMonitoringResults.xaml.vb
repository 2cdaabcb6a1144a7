Partial Public Class LocalAgencyMonitoringResultsView
    Inherits View.ViewBase

End Class

''' <summary>
''' Friend scope limits this member-less class to its assembly; LocalAgencyMonitoringResultsView
''' derives from View.ViewBase instead.
''' </summary>
Friend Class LocalAgencyMonitoringResults

End Class
