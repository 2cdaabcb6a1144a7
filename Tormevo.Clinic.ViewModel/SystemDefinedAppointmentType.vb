Namespace Global.Tormevo.Clinic.ViewModel
Public Class SystemDefinedAppointmentType

End Class
End Namespace
