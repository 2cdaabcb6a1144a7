Partial Public Class PrepareFoodInstruments
    Inherits ViewBase

#Region " Constructor "

    ''' <summary>
    ''' Initialize the Prepare Food Instruments view.
    ''' </summary>
    Public Sub New()
        ' Let me use InitializeComponent method.
        InitializeComponent()

    End Sub

#End Region

End Class
