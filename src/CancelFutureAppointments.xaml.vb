Partial Public Class CancelFutureAppointments
    Inherits Windows.Controls.UserControl

End Class
