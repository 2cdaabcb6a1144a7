Imports Tormevo.ProxyService.FacadeProxy
Imports Tormevo.Clinic.ViewModel
Imports Tormevo.Clinic.ViewModel.VendorPortal
Imports System.Windows
Imports System.Windows.Controls

Partial Public Class VendorApplication

End Class
