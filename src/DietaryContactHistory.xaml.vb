''' <summary>
''' Interaction logic for DietaryContactHistory.xaml
''' </summary>
Partial Public Class DietaryContactHistory

    ''' <summary>
    ''' InitializeComponent must run first to build the XAML elements.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub


End Class
