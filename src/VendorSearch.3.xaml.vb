Imports Tormevo.ProxyService.FacadeProxy.EnhancedVendorSearchFacadeProxy
Imports Microsoft.Practices.Prism.Regions
Imports Tormevo.Framework.Base
Imports Tormevo.Framework

''' <summary>
''' These classes share the project root namespace; a same-named view elsewhere would collide.
''' </summary>
Public Class ConfirmVoidFI
End Class

Public Class ExportFilePopup
End Class

Public Class VendorProcessFlow
End Class

Public Class VendorSearchControl
End Class
