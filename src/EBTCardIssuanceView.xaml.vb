' Code-behind for a XAML view derived from ViewBase that only loads its markup.
Imports System.Windows.Controls

Partial Public Class EBTCardIssuanceView
	Inherits ViewBase

	Public Sub New()
		' ViewBase construction finishes before InitializeComponent creates the declared controls.
		MyBase.New()
		InitializeComponent()
	End Sub
End Class
