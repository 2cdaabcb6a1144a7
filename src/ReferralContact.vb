' Imports Prism region and framework namespaces for ReferralContact, which declares no members
' here.
Imports Microsoft.Practices.Prism.Regions
Imports Tormevo.Framework.Base

Public Class ReferralContact

End Class
