''' <summary>
''' Declares the MonitoringVisitDocumentPrint class without any fields, properties or methods.
''' </summary>
Public Class MonitoringVisitDocumentPrint
End Class
