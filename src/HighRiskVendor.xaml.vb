' Imports System.Windows for HighRiskIndicator, a class that declares no members here.
Imports System.Windows

Public Class HighRiskIndicator

End Class
