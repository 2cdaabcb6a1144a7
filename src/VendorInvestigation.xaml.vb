' View deriving from ViewBase that only loads its XAML, with an empty VendorInvestigation class
' declared beside it.
Imports System.Windows.Controls
Imports Tormevo.ProxyService
Imports Microsoft.Practices.Prism.Regions
Imports Tormevo.Framework.Base
Imports Tormevo.Framework

Public Class VendorInvestigationView
    Inherits ViewBase

    Public Sub New()
        InitializeComponent()
    End Sub

End Class

Public Class VendorInvestigation
End Class
