' Declares VendorApplicationView and a partial VendorApplication class, neither defining any
' members in this file.
Imports Tormevo.ProxyService.FacadeProxy
Imports Tormevo.Clinic.ViewModel
Imports Tormevo.Clinic.ViewModel.VendorPortal
Imports System.Windows
Imports System.Windows.Controls

Public Class VendorApplicationView

End Class

Partial Public Class VendorApplication

End Class
