Partial Public Class ManageCommunicationTemplatesView
    Inherits View.ViewBase

End Class

''' <summary>
''' Friend class with no members or base type; ManageCommunicationTemplatesView above does not
''' derive from it.
''' </summary>
Friend Class ManageCommunicationTemplates

End Class
