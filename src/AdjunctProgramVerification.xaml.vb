Partial Public Class AdjunctProgramVerification
    Inherits System.Windows.Controls.UserControl
    ''' <summary>
    ''' Loads the stacked images and lblResult declared in the XAML.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
    End Sub

End Class
