Partial Public Class NewFundConversion
    Inherits ViewBase

End Class
