' Declares an empty ViewBase view and an empty companion class.
Imports Tormevo.Framework.Characteristics

Partial Public Class VendorPrintVerificationView
    Inherits ViewBase

End Class

Public Class VendorPrintVerification
End Class
