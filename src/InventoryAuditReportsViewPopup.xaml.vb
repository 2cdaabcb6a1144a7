Imports System.Windows.Controls

Partial Public Class InventoryAuditReportsPopupView
    Inherits UserControl

End Class

''' <summary>
''' Declares no members, and unlike InventoryAuditReportsPopupView, is not a UserControl.
''' </summary>
Public Class InventoryAuditReportsViewPopup

End Class
