Imports Tormevo.Framework.Base
Imports Tormevo.Framework

''' <summary>
''' Markup must use this class name, not the file name.
''' </summary>
Partial Public Class VendorApplicationAuthorizationPopup

End Class
