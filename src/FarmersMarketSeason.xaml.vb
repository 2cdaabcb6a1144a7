' Code-behind for a XAML view; its constructor only instantiates the controls the markup declares.
Imports System.Windows.Controls

Partial Public Class FarmersMarketSeasonView


	Public Sub New()
		InitializeComponent()
    End Sub
End Class
