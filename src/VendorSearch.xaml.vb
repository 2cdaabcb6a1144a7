' Declares one ViewBase view and three empty classes, none of which adds members.
Imports System.Windows.Markup
Imports System.ComponentModel.Composition
Imports Microsoft.Practices.Prism.Regions
Imports Tormevo.Framework
Imports Microsoft.Practices.Composite.Presentation.Regions
Imports Tormevo.ProxyService.FacadeProxy.EnhancedVendorSearchFacadeProxy
Imports Tormevo.Framework.Base

Public Class VendorSearch
    Inherits ViewBase
End Class

Public Class ConfirmVoidFI
End Class

Public Class ExportFilePopup
End Class

''' <summary>
''' Empty class that neither inherits ViewBase nor declares members.
''' </summary>
Public Class VendorSearchControl
End Class
