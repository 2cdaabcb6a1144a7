Partial Public Class DisposeProductItemView

End Class
