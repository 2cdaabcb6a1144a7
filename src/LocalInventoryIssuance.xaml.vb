Partial Public Class LocalInventoryIssuance

End Class
