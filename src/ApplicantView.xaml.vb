Imports Tormevo.Clinic.ViewModel
Imports Tormevo.Model

''' <summary>
''' Interaction logic for ApplicantView.xaml
''' </summary>
Public Class ApplicantViewPage
    Inherits ViewBase


End Class
