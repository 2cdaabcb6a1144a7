' Builds this view by running ViewBase construction first, then loading the controls declared in
' its XAML.
Partial Public Class CaseFileSearchView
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
