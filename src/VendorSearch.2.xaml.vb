Imports System.Windows.Markup
Imports System.ComponentModel.Composition
Imports Microsoft.Practices.Prism.Regions
Imports Tormevo.Framework
Imports Microsoft.Practices.Composite.Presentation.Regions

''' <summary>
''' No Namespace is declared, so this name must be unique in the project root.
''' </summary>
Public Class VendorSearch
End Class
