' Imports WPF namespaces for VendorViolationAssessment, a class declaring no members here.
Imports System.Windows.Controls
Imports System.Windows

Public Class VendorViolationAssessment
End Class
