Public Class ReferenceTableList

End Class
