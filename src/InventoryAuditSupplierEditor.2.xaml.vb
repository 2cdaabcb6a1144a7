Public Class InventoryAuditSupplierEditor

End Class
