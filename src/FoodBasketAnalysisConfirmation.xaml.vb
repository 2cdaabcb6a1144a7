' User control whose constructor loads its markup layout, declared alongside an empty public class
' under a different name.
Imports Tormevo.Framework.View.Common
Imports Tormevo.Clinic.Model

Partial Public Class VendorFoodBasketAnalysisConfirmation
    Inherits UserControl

#Region " Constructor "

    Public Sub New()

        Me.InitializeComponent()

    End Sub

#End Region
End Class

Public Class FoodBasketAnalysisConfirmation
End Class
