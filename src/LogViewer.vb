Partial Public Class LogViewer

End Class
