' Code-behind whose constructor only loads the XAML markup, adding no logic of its own.
Imports System.Windows.Controls
Imports System.Windows

Partial Public Class InvestigateFoodInstrumentsView

    Public Sub New()
        InitializeComponent()
    End Sub
End Class
