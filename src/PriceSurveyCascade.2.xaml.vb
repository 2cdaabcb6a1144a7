Imports System.Windows.Controls
Imports System.Windows

''' <summary>
''' Only this declaration may omit Partial; other parts must include it.
''' </summary>
Public Class PriceSurveyCascade


End Class
