' View whose constructor loads the markup layout; an empty public class follows it.
Imports Tormevo.Clinic.Model
Imports Tormevo.Clinic.ViewModel

Partial Public Class GrocerySupplierView
  Inherits ViewBase

#Region " Constructor "

  Public Sub New()

    Me.InitializeComponent()

  End Sub

#End Region

End Class

Public Class GrocerySupplier


End Class
