' Defines a ViewBase view whose constructor loads its XAML, plus an empty companion class.
Imports System.Windows.Markup
Imports System.ComponentModel.Composition
Imports Microsoft.Practices.Prism.Regions
Imports Tormevo.Framework
Imports Microsoft.Practices.Composite.Presentation.Regions

Public Class VendorPriceSurveysView
    Inherits ViewBase

    ''' <summary>
    ''' InitializeComponent must run before any markup-defined element is used.
    ''' </summary>
    Sub New()

        ' This call is required by the designer.
        InitializeComponent()


    End Sub


End Class

Public Class VendorPriceSurveys
End Class
