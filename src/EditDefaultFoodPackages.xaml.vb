' Code-behind for a ViewBase-derived XAML view; constructing it just loads the markup.
Imports System.Windows.Controls

Partial Public Class EditDefaultFoodPackages
	Inherits ViewBase

	Public Sub New()
		InitializeComponent()
	End Sub
End Class
