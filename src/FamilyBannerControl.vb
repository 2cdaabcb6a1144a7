Imports Tormevo.Framework.Base

Partial Public Class FamilyBannerControl
End Class
