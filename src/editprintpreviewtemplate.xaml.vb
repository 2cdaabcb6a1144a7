Public Partial Class EditPrintPreviewTemplateControl

End Class

''' <summary>
''' Declared Public, so other assemblies can reference this type alongside its control.
''' </summary>
Public Class EditPrintPreviewTemplate

End Class
