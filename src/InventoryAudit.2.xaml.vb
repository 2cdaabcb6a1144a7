Partial Class InventoryAudit

End Class
