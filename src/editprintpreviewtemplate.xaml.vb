Public Partial Class EditPrintPreviewTemplateControl

End Class
