Partial Public Class InventoryAuditInvoiceView

End Class

Partial Class InventoryAuditInvoice
End Class
