' Declares RePrintComplianceBuyFoodInstrumentsView and RePrintComplianceBuyFoodInstruments,
' neither defining any members here.
Imports Microsoft.Practices.Prism.Regions
Imports Tormevo.Framework.Base
Imports Tormevo.Framework

Public Class RePrintComplianceBuyFoodInstrumentsView

End Class

Public Class RePrintComplianceBuyFoodInstruments


End Class
