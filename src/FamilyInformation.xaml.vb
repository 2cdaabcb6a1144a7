Imports Tormevo.Clinic.ViewModel
Imports System.Windows
Imports System.Windows.Controls.Primitives

''' <summary>
''' Interaction logic for FamilyInformation.xaml
''' </summary>
Partial Public Class FamilyInformation


End Class
