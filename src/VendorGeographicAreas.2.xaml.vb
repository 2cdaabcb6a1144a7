Imports System.ServiceModel
Imports Tormevo.ProxyService.FacadeProxy
Imports Tormevo.Clinic.ViewModel
Imports Tormevo.Clinic.ViewModel.VendorProfile
Imports Tormevo.Clinic.Common
Imports System.Windows.Controls
Imports System.Windows

Partial Class VendorGeographicAreas
End Class
