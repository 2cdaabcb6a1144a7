Namespace Global.Tormevo.Clinic.ViewModel
''' <summary>
''' Derives from the WPF ViewBase class and adds no members, so it behaves exactly as that base.
''' </summary>
Public Class MaintainGoals
  Inherits System.Windows.Controls.ViewBase

End Class
End Namespace
