' Imports the vendor search facade proxy for VenderEventSearch, which declares no members.
Imports Tormevo.ProxyService.FacadeProxy.EnhancedVendorSearchFacadeProxy

Public Class VenderEventSearch
End Class
