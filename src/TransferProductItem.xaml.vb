Partial Public Class TransferProductItem

End Class
