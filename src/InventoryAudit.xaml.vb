Partial Public Class InventoryAuditView

End Class
