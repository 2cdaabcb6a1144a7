Partial Public Class ManageVendorFormsView
    Inherits ViewBase

End Class
