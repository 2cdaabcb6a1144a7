Public Class InventoryAuditReportsViewPopup

End Class
