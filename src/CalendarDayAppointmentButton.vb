' A Button subtype that adds no members or behavior of its own.
Imports System.Windows.Markup
Imports Tormevo.Clinic.ViewModel

Public Class CalendarDayAppointmentButton : Inherits System.Windows.Controls.Button
#Region "Dependency Properties"

#End Region


End Class
