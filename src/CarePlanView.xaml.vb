Partial Public Class CarePlanView
    Inherits ViewBase

End Class
