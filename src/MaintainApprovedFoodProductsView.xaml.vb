' Code-behind for a ViewBase-derived XAML view whose constructor only loads the markup.
Imports System.Windows.Controls

Partial Public Class MaintainApprovedFoodProductsView
	Inherits ViewBase
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
