''' <summary>
''' Interaction logic for FamilyAlertsMaintenance.xaml
''' </summary>
Partial Public Class FamilyAlertsMaintenance

    ''' <summary>
    ''' InitializeComponent must run first to build the XAML elements.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub


End Class
