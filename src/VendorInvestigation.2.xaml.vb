Imports Tormevo.ProxyService
Imports Microsoft.Practices.Prism.Regions
Imports Tormevo.Framework.Base
Imports Tormevo.Framework

''' <summary>
''' Only one declaration of this class may omit Partial.
''' </summary>
Public Class VendorInvestigation
End Class
