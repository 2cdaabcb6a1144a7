Namespace Global.Tormevo.Clinic.ViewModel
''' <summary>
''' Public view-model class in this namespace, declaring no members of its own.
''' </summary>
Public Class AnthroBioSummaryControl

End Class
End Namespace
