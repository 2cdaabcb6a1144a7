' View that only loads its markup layout when built, beside an empty public class.
Imports Tormevo.Clinic.Model
Imports Tormevo.Clinic.ViewModel

Partial Public Class FormulaSupplierView
  Inherits ViewBase

#Region " Constructor "

  Public Sub New()

    Me.InitializeComponent()

  End Sub

#End Region

End Class

Public Class FormulaSupplier


End Class
