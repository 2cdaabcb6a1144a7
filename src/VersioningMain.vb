Imports System.ServiceModel
Imports Tormevo.ProxyService.FacadeProxy
Imports Tormevo.Clinic.ViewModel
Imports Tormevo.Clinic.ViewModel.VendorDashBoard
Imports Tormevo.Clinic.ViewModel.Common
Imports Tormevo.Framework
Imports Tormevo.Framework.Base
Imports System.Windows.Markup
Imports System.Windows.Threading
Imports System.Windows

Partial Public Class VersioningMain

End Class
