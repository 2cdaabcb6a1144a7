Partial Public Class PrepareFarmersMarketFoodInstruments
    Inherits ViewBase

#Region " Constructor "

    ''' <summary>
    ''' Initialize the Prepare Farmers Market Food Instruments view.
    ''' </summary>
    Public Sub New()
        ' Let me use InitializeComponent method.
        InitializeComponent()

    End Sub

#End Region

End Class
