Imports System.Windows.Controls
''' <summary>
''' Interaction logic for AppointmentSlotTemplate.xaml
''' </summary>
Public Class AppointmentSlotView

End Class
