Imports Tormevo.Clinic.ViewModel
''' <summary>
''' View with no content of its own, declared in XAML as a ViewBase.
''' </summary>
Public Class AssetMaintenanceView
  Inherits ViewBase
    Sub New()
        ' This call is required by the designer.
        InitializeComponent()
  End Sub
End Class
