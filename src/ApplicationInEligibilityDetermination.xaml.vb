Imports Tormevo.Clinic.ViewModel
Imports System.Windows.Automation.Peers
Imports System.Windows.Threading


Partial Public Class ApplicationInEligibilityDetermination

End Class
