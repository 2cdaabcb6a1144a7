Imports System.Windows.Media.Animation
Imports Tormevo.Clinic.ViewModel
Imports System.Windows.Interactivity
Imports System.Windows
Imports System.Windows.Controls
Partial Public Class CertificationContactSummaryView
    Inherits ViewBase
End Class
