Imports Tormevo.Clinic.View
Namespace Global.Tormevo.Clinic.ViewModel
Public Class SummaryControl

End Class
End Namespace
