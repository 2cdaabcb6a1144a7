' Partial view class completed by its XAML; construction runs ViewBase setup, then
' InitializeComponent creates the declared controls.
Partial Public Class CreateSurveyDistributionListView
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
