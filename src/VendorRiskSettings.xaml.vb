' Imports markup, composition, Prism region and framework namespaces for VendorRiskSettings, which
' stays empty.
Imports System.Windows.Markup
Imports System.ComponentModel.Composition
Imports Microsoft.Practices.Prism.Regions
Imports Microsoft.Practices.Composite.Presentation.Regions
Imports Tormevo.Framework

Public Class VendorRiskSettings
	
End Class
