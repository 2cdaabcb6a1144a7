Imports Tormevo.Framework.View.Common
Imports Tormevo.Clinic.Model

Partial Public Class VendorFoodBasketAnalysisConfirmation
    Inherits UserControl

#Region " Constructor "

    Public Sub New()

        ' Loads the layout; this control exposes no named controls to its code.
        Me.InitializeComponent()

    End Sub

#End Region
End Class
