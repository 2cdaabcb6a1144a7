Partial Public Class ProductSearchForRebateContract

End Class
