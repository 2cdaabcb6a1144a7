''' <summary>
''' Shares the root namespace with every view here; keep the name unique.
''' </summary>
Public Class VendorPrintVerification
End Class
