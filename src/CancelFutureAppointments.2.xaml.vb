Public Class CancelFutureAppointments

End Class
