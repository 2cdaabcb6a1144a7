Namespace Global.Tormevo.Clinic.ViewModel
Public Class CustomAppointment

End Class
End Namespace
