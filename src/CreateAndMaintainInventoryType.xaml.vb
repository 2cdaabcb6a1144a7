' Constructs this ViewBase view; its only work is loading the controls declared in the matching
' XAML markup.
Partial Public Class CreateAndMaintainInventoryTypeView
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
