''' <summary>
''' Interaction logic for MaintainClinicHoursTemplates.xaml
''' </summary>
Partial Public Class MaintainClinicHoursView
	Inherits ViewBase

	''' <summary>
	''' InitializeComponent must run first, before anything touches elements declared in the
	''' XAML.
	''' </summary>
	Public Sub New()

		' This call is required by the designer.
		InitializeComponent()

		' Add any initialization after the InitializeComponent() call.

	End Sub

End Class
