' ViewBase view whose constructor only initializes the base class and then loads its XAML-declared
' controls.
Partial Public Class SearchProductInventoryView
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
