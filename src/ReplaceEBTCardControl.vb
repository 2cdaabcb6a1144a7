Partial Public Class ReplaceEBTCardControl

End Class
