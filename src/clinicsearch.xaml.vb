Imports Tormevo.Clinic.ViewModel.Appointment

Partial Public Class ClinicSearchControl
    Inherits ViewBase

End Class

''' <summary>
''' Friend scope: unlike the public ViewBase-derived control above, only this assembly sees it.
''' </summary>
Friend Class ClinicSearch

End Class
