Partial Public Class TelehealthPortalNewGroupDocumentPopup
   Inherits ViewBase

End Class
