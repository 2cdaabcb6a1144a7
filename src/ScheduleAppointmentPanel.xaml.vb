Imports System.Windows.Controls

''' <summary>
''' Interaction logic for ScheduleAppointmentPanel.xaml
''' </summary>
Partial Public Class ScheduleAppointmentPanelControl
	Inherits UserControl

	''' <summary>
	''' Any setup after this call can rely on XAML elements already existing.
	''' </summary>
	Public Sub New()

		' This call is required by the designer.
		InitializeComponent()

		' Add any initialization after the InitializeComponent() call.

	End Sub

End Class
