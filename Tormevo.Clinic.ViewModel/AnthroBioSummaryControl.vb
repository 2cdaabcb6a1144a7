Imports Tormevo.Clinic.View
Namespace Global.Tormevo.Clinic.ViewModel
Public Class AnthroBioSummaryControl

End Class
End Namespace
