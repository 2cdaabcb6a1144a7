Imports System.Windows
Imports System.Windows.Controls
Imports Tormevo.Clinic.Model
Imports Tormevo.Clinic.ViewModel
''' <summary>
''' Interaction logic for AssetTemplateManagement.xaml
''' </summary>
Partial Public Class AssetTemplateView

End Class
