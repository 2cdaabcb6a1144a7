Partial Public Class TwoWayFileProcessDetail

End Class
