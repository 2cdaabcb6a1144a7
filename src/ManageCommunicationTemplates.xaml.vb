Partial Public Class ManageCommunicationTemplatesView
    Inherits View.ViewBase

End Class
