Partial Class InventoryAuditInvoice
End Class
