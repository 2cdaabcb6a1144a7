' View that loads its markup layout on construction, followed by an empty partial class.
Imports Tormevo.Clinic.Model
Imports Tormevo.Clinic.ViewModel

Partial Public Class FoodBasketDetailView
  Inherits ViewBase

#Region " Constructor "

  Public Sub New()

    Me.InitializeComponent()

  End Sub

#End Region

End Class

Partial Class FoodBasketDetail
End Class
