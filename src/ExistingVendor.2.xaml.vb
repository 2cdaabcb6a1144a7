Imports System.Windows

Partial Class ExistingVendor

End Class
