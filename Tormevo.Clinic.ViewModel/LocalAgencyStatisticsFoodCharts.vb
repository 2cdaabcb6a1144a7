Imports Tormevo.Clinic.View
Namespace Global.Tormevo.Clinic.ViewModel
Public Class LocalAgencyStatisticsFoodCharts

End Class
End Namespace
