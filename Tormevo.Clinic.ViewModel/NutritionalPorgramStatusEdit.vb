Imports Tormevo.Clinic.View
Namespace Global.Tormevo.Clinic.ViewModel
Public Class NutritionalPorgramStatusEdit

End Class
End Namespace
