Imports System.ServiceModel
Imports Tormevo.Clinic.ViewModel
Imports Tormevo.Clinic.ViewModel.VendorDashBoard
Imports Tormevo.ProxyService.FacadeProxy
Imports Tormevo.Clinic.Common
Imports System.Windows

''' <summary>
''' Markup and other parts must match this class name exactly.
''' </summary>
Public Class VendorRiskAnalysis

End Class
