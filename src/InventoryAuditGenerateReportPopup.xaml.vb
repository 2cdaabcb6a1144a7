Imports System.Windows.Controls

Partial Public Class InventoryAuditGenerateReportPopupView
    Inherits UserControl

End Class
