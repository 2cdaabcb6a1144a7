' Code-behind for a view derived from ViewBase that loads its markup-defined layout when
' constructed; an empty public class is declared beside it.
Imports Tormevo.Clinic.ViewModel
Imports Tormevo.ProxyService.FacadeProxy
Imports Tormevo.Framework.Base
Imports Tormevo.Framework
Imports System.Windows
Imports System.Windows.Markup
Imports Microsoft.Practices.Prism.Regions

Partial Public Class DefinePeerGroupView
    Inherits ViewBase

#Region " Constructors "

    Public Sub New()

        Me.InitializeComponent()

    End Sub

#End Region

End Class

Public Class DefinePeerGroup

End Class
