' Declares six classes, each with no members, so none adds fields, methods or behavior in this
' file.
Imports System.Windows.Markup
Imports Tormevo.ProxyService.FacadeProxy
Imports Microsoft.Practices.Prism.Regions
Imports Tormevo.Framework.Base
Imports Tormevo.Framework

Public Class VendorCommunicationView

End Class

Public Class VendorCommunication
End Class

Public Class VendorCommunicationExport
End Class

Public Class VendorCommunicationPreview
End Class

Public Class VendorContact
End Class

Public Class VendorFoodInstrumentGeneration
End Class
