Namespace Global.Tormevo.Clinic.ViewModel
Public Class ManageAppointmentTypes

End Class
End Namespace
