' Defines a ViewBase view whose constructor loads its XAML, plus an empty class.
Imports System.ServiceModel
Imports Tormevo.Clinic.ViewModel
Imports Tormevo.Clinic.ViewModel.VendorDashBoard
Imports Tormevo.ProxyService.FacadeProxy
Imports Tormevo.Clinic.Common
Imports System.Windows

Public Class VendorRiskAnalysisView
    Inherits ViewBase

    ''' <summary>
    ''' Loads the markup before anything touches its named elements.
    ''' </summary>
    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

End Class

Public Class VendorRiskAnalysis

End Class
