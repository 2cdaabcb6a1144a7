Partial Public Class CustomAppointment
    Inherits Windows.Controls.UserControl

End Class
