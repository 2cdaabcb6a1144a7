Partial Public Class ReferenceTableList
    Inherits ViewBase

End Class
