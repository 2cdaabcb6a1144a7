Imports System.Windows.Controls.Primitives
Imports System.Windows.Controls
Imports System.Windows

''' <summary>
''' Interaction logic for RiskContactView.xaml
''' </summary>
Partial Public Class RiskContactView
    Inherits ViewBase

End Class
