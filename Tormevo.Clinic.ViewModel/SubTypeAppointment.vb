Namespace Global.Tormevo.Clinic.ViewModel
Public Class SubTypeAppointment

End Class
End Namespace
