Partial Public Class NavigationBarView
    Inherits System.Windows.Controls.UserControl

End Class
