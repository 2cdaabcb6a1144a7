Namespace Global.Tormevo.Clinic.ViewModel
Public Class ClinicStatisticsCaseloadToStaffCharts

End Class
End Namespace
