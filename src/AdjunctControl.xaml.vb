Partial Public Class AdjunctControlView
    Inherits System.Windows.Controls.UserControl

End Class
