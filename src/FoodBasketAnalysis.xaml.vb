' View code-behind whose constructor does nothing but load the markup-defined layout.
Imports Tormevo.Clinic.Model
Imports Tormevo.Clinic.ViewModel

Partial Public Class FoodBasketAnalysis
  Inherits ViewBase

#Region " Constructor "

  Public Sub New()

    Me.InitializeComponent()

  End Sub

#End Region

End Class
