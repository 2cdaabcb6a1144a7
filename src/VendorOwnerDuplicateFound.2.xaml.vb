Imports System.Windows.Controls
Imports System.Windows

''' <summary>
''' Markup naming this class must use this exact name.
''' </summary>
Public Class VendorOwnerDuplicateFound
End Class
