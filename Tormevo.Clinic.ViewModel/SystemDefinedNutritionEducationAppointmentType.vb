Namespace Global.Tormevo.Clinic.ViewModel
Public Class SystemDefinedNutritionEducationAppointmentType

End Class
End Namespace
