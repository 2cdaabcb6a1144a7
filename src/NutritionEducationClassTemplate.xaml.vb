''' <summary>
''' Interaction logic for NutritionEducationClassTemplate.xaml
''' </summary>
Partial Public Class NutritionEducationClassView
	Inherits ViewBase

	''' <summary>
	''' Child day settings fields are null until InitializeComponent builds them from the XAML.
	''' </summary>
	Public Sub New()

		' This call is required by the designer.
		InitializeComponent()

		' Add any initialization after the InitializeComponent() call.

	End Sub

End Class
