Partial Public Class SystemDefinedAppointmentType
    Inherits Windows.Controls.UserControl

End Class
