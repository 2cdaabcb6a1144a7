Partial Public Class SingleProcessDetail
    Inherits Windows.Controls.UserControl
End Class
