Partial Public Class VOC

End Class
