Partial Public Class ManageCommunicationQueueView
    Inherits View.ViewBase

End Class
