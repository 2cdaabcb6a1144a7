Imports System.Windows.Controls
''' <summary>
''' Interaction logic for AppointmentSlotTemplateDaySettings.xaml
''' </summary>
Public Class DaySettingsView

End Class
