' Imports WPF namespaces for Window2, which declares no members in this file.
Imports System.Windows
Imports System.Windows.Controls

Public Class Window2
End Class
