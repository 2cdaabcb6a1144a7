''' <summary>
''' Declares the ManageHighRiskVendors class without any fields, properties or methods.
''' </summary>
Public Class ManageHighRiskVendors
End Class
