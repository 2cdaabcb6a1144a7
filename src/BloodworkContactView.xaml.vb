' Code-behind for a user control that adds nothing to UserControl.
Imports Tormevo.Clinic.ViewModel
Public Class BloodworkContactPage
    Inherits System.Windows.Controls.UserControl

End Class
