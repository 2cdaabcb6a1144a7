Partial Public Class ManageVendorFormsDetailView
    Inherits ViewBase

End Class

''' <summary>
''' Declares no members and does not inherit ViewBase, unlike the view above.
''' </summary>
Public Class ManageVendorFormsDetail

End Class
