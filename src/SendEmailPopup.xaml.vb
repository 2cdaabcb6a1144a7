' Creates this ViewBase view and builds its control tree from the paired XAML markup via
' InitializeComponent.
Partial Public Class SendEmailPopupView
    Inherits ViewBase

#Region " Constructors "

    ''' <summary>
    ''' Default Constructor.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.InitializeComponent()

    End Sub

#End Region

End Class
