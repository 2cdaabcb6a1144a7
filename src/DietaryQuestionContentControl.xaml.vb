Partial Public Class DietaryQuestionContentView

    ''' <summary>
    ''' InitializeComponent must run first to build the XAML elements.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

End Class
