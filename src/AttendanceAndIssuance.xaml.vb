Imports System.Windows
Imports System.Windows.Controls
Imports Tormevo.Clinic.Model
Imports Tormevo.Clinic.ViewModel
Imports Tormevo.Framework.Utility

Partial Public Class AttendanceAndIssuance

End Class
