Partial Public Class PrintConfirmation

End Class
