' Code-behind for a ViewBase-derived XAML view that does nothing except load its markup.
Imports System.Windows.Controls

Partial Public Class ReplaceCurrentMonthFIView
	Inherits ViewBase

	Public Sub New()
		' The base constructor runs first, so ViewBase is set up before the controls exist.
		MyBase.New()
		InitializeComponent()
    End Sub
End Class
