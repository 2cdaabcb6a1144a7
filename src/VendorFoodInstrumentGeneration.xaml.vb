Imports System.Windows

Partial Public Class VendorFoodInstrumentGenerationView
    Inherits ViewBase

    ''' <summary>
    ''' Any setup added here belongs after InitializeComponent, once controls exist.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

End Class
