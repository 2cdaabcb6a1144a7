Imports System.Windows.Controls
Imports Tormevo.Clinic.ViewModel
''' <summary>
''' Interaction logic for ManageStaffTraining.xaml
''' </summary>
Public Class StaffTrainingView


End Class
