Imports Tormevo.Clinic.ViewModel
Imports Tormevo.Model

''' <summary>
''' Interaction logic for DocumentsAssessment.xaml
''' </summary>
Public Class DocumentsAssessmentPanel
    Inherits ViewBase

End Class
