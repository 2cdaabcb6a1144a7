' Imports framework and WPF namespaces for ComplianceBuyDetail, which adds no members here.
Imports Tormevo.Framework
Imports System.Windows

Public Class ComplianceBuyDetail

End Class
