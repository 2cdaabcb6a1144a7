' View derived from ViewBase whose construction only loads the layout and bindings declared in its
' paired markup.
Imports Tormevo.Clinic.Model
Imports Tormevo.Framework.View.Common
Imports Tormevo.Clinic.ViewModel
Imports Tormevo.Framework.Base
Imports Tormevo.Framework

Partial Public Class FiftyPercentAnalysisPopup
  Inherits ViewBase

#Region " Constructor "

  Public Sub New()

    Me.InitializeComponent()

  End Sub

#End Region

End Class
