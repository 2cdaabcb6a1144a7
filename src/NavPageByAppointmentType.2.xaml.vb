Public Class NavPageByAppointmentType

End Class
