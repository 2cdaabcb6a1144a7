Public Class EditPrintPreviewTemplate

End Class
