''' <summary>
''' Interaction logic for ManageDuplicateAppointments.xaml
''' </summary>
Partial Public Class DuplicateAppointmentsView

End Class
