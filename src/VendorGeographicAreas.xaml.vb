' Code-behind view deriving from ViewBase whose constructor only calls InitializeComponent, so all
' of its layout comes from the paired XAML.
Imports System.ServiceModel
Imports Tormevo.ProxyService.FacadeProxy
Imports Tormevo.Clinic.ViewModel
Imports Tormevo.Clinic.ViewModel.VendorProfile
Imports Tormevo.Clinic.Common
Imports System.Windows.Controls
Imports System.Windows

Partial Public Class VendorGeographicAreas
    Inherits ViewBase

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

End Class
