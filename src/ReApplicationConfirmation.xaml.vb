Partial Public Class ReApplicationConfirmation
  Inherits System.Windows.Controls.UserControl

End Class
