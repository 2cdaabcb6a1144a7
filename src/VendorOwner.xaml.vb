Partial Public Class VendorOwnerView
    Inherits ViewBase
End Class
