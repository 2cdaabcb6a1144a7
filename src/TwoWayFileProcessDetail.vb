Public Class TwoWayFileProcessDetail

End Class
