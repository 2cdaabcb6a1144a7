Partial Public Class PrintandSign

End Class
