''' <summary>
''' Interaction logic for AddAppointmentTypes.xaml
''' </summary>
Partial Public Class AddAppointmentTypes
    Inherits UserControl

End Class
