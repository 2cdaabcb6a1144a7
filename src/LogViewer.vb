Public Class LogViewer

End Class
