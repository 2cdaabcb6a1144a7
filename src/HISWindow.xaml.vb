Partial Public Class HisWindowView
    Inherits ViewBase
End Class
