' Declares PriceSurveyCascadeView and PriceSurveyCascade, two classes that define no members here.
Imports System.Windows.Controls
Imports System.Windows

Public Class PriceSurveyCascadeView

End Class

Public Class PriceSurveyCascade


End Class
