''' <summary>
''' Interaction logic for PendingListOutOfOrderReason.xaml
''' </summary>
Partial Public Class PendingListOutOfOrderReason
	Inherits System.Windows.Controls.UserControl


	''' <summary>
	''' The XAML has no x:Name, so no named element fields exist.
	''' </summary>
	Public Sub New()

		' This call is required by the designer.
		InitializeComponent()

		' Add any initialization after the InitializeComponent() call.

	End Sub
End Class
