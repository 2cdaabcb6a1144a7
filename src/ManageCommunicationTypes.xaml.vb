Partial Public Class ManageCommunicationTypes
    Inherits View.ViewBase

End Class
