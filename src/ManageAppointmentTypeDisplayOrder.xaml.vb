Imports System.Windows.Controls
Imports Tormevo.Framework.Utility

Partial Public Class ManageAppointmentTypeDisplayOrder

End Class
