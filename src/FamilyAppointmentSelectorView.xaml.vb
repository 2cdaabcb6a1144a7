Imports System.Windows.Controls

Partial Public Class FamilyAppointmentSelectorView
    Inherits UserControl

End Class
