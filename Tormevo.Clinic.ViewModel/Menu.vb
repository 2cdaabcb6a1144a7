Namespace Global.Tormevo.Clinic.ViewModel
Public Class Menu

End Class
End Namespace
