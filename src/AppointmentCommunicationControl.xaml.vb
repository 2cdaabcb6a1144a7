Imports System.Windows.Controls

Partial Public Class AppointmentCommunicationControl
    Inherits UserControl

End Class
