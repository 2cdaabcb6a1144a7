Partial Public Class ManageCommunicationQueueView
    Inherits View.ViewBase

End Class

''' <summary>
''' Declares no members; visible only within its assembly, separate from
''' ManageCommunicationQueueView's View.ViewBase lineage.
''' </summary>
Friend Class ManageCommunicationQueue

End Class
