Partial Public Class MonitoringVisitClosureView
    Inherits System.Windows.Controls.UserControl

End Class

''' <summary>
''' Markup naming this class in x:Class must match this name exactly.
''' </summary>
Public Class MonitoringVisitClosure

End Class
