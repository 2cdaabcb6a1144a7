Imports Microsoft.Practices.Prism.Regions
Imports Tormevo.Framework.Base
Imports Tormevo.Framework

''' <summary>
''' Only this declaration may omit Partial; any other part must include it.
''' </summary>
Public Class RePrintComplianceBuyFoodInstruments


End Class
