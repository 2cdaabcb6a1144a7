Partial Public Class InventoryAuditView

End Class

Partial Class InventoryAudit

End Class
