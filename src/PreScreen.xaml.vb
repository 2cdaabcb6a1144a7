''' <summary>
''' Declares the VendorPreScreen class without any fields, properties or methods.
''' </summary>
Public Class VendorPreScreen

End Class
