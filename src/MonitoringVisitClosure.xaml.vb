Partial Public Class MonitoringVisitClosureView
    Inherits System.Windows.Controls.UserControl

End Class
