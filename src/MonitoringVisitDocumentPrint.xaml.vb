Partial Public Class MonitoringVisitDocumentPrintView
    Inherits System.Windows.Controls.UserControl

End Class
