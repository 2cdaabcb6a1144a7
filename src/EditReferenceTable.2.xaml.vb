Imports System.Windows.Controls

''' <summary>
''' Declaring a different base here would conflict with the one generated from the XAML root.
''' </summary>
Public Class EditReferenceTableControl

End Class
