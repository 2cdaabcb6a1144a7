Partial Public Class ManualFoodInstrumentsView
    Inherits ViewBase

#Region " Constructor "

    ''' <summary>
    ''' Initialize the Generate Manual Food Instruments view.
    ''' </summary>
    Public Sub New()

        'Let me use InitializeComponent method.
        InitializeComponent()

    End Sub

#End Region

End Class
