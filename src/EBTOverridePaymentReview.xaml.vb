''' <summary>
''' A ViewBase-derived view whose constructor only calls InitializeComponent to load the XAML
''' layout.
''' </summary>
Public Class EBTOverridePaymentReview
    Inherits ViewBase
#Region "Methods"
    Public Sub New()
        InitializeComponent()
    End Sub
#End Region
End Class
