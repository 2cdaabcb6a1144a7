Imports Tormevo.ProxyService.FacadeProxy
Imports Tormevo.Framework.Base
Imports Tormevo.Framework
Imports System.Windows
Imports System.Windows.Markup
Imports Microsoft.Practices.Prism.Regions

''' <summary>
''' Only this declaration may omit Partial; other parts must include it.
''' </summary>
Public Class DefinePeerGroup

End Class
