Public Class ReplaceEBTCardControl

End Class
