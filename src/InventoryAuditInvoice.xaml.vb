Partial Public Class InventoryAuditInvoiceView

End Class
