Partial Public Class ManageVendorFormsDetailView
    Inherits ViewBase

End Class
