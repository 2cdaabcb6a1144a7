Imports System.Windows.Markup
Imports System.ComponentModel.Composition
Imports Microsoft.Practices.Prism.Regions
Imports Tormevo.Framework
Imports Microsoft.Practices.Composite.Presentation.Regions

''' <summary>
''' Only this declaration may omit Partial; other parts must include it.
''' </summary>
Public Class VendorPriceSurveys
End Class
