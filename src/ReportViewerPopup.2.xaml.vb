Friend Class ReportViewerPopup

End Class
