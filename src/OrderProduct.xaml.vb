' Constructs the view by chaining to ViewBase, then loading the layout defined in its paired XAML.
Partial Public Class OrderProduct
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
