Partial Public Class ConfigureIssuanceFrequency
    Inherits System.Windows.Controls.UserControl

End Class
