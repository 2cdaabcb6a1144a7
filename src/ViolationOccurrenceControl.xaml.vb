Imports Tormevo.Clinic.ViewModel
Imports Tormevo.Model

''' <summary>
''' Interaction logic for ViolationOccurrenceControl.xaml
''' </summary>
Public Class ViolationOccurrencePanel

End Class
