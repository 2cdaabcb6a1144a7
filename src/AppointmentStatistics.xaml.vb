Partial Public Class AppointmentStatistics
    Inherits Tormevo.Clinic.View.ViewBase
End Class
