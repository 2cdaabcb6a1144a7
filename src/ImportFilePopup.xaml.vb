Partial Public Class ImportFilePopupView
    Inherits Windows.Controls.UserControl
End Class
