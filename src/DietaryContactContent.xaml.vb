''' <summary>
''' Interaction logic for DietaryContactContent.xaml
''' </summary>
Partial Public Class DietaryContactContent

    ''' <summary>
    ''' InitializeComponent must run first to build the XAML elements.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub


End Class
