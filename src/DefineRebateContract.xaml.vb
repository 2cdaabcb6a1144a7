Partial Public Class DefineRebateContract
    Inherits ViewBase

End Class
