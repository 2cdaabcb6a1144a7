Imports Tormevo.Clinic.ViewModel
Imports System.Windows
Imports System.Windows.Controls.Primitives

''' <summary>
''' Interaction logic for FamilyInformationPopup.xaml
''' </summary>
Partial Public Class FamilyInformationPopup


End Class
