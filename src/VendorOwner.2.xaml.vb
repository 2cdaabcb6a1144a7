Imports System.Windows.Controls
Imports System.Windows

''' <summary>
''' Other parts of this class must say Partial and keep Public or omit access.
''' </summary>
Public Class VendorOwner

End Class
