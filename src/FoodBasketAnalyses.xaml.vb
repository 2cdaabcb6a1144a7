Imports Tormevo.Clinic.Core
Imports Tormevo.Clinic.Model

Public Class FoodBasketAnalyses
    Inherits ViewBase

    ''' <summary>
    ''' The Results grid is usable only after InitializeComponent loads the XAML.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
