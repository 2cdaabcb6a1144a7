Imports System.Windows.Controls

Partial Public Class ReportViewerPopup
    Inherits UserControl

End Class
