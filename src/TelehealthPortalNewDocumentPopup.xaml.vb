Partial Public Class TelehealthPortalNewDocumentPopup
   Inherits ViewBase

End Class
