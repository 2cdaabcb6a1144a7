Partial Public Class EditProductItemView

End Class
