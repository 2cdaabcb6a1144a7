Partial Public Class SubTypeAppointment
    Inherits Windows.Controls.UserControl

End Class
