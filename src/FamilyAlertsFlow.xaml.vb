''' <summary>
''' Interaction logic for FamilyAlertsFlow.xaml
''' </summary>
Partial Public Class FamilyAlertsFlow

    ''' <summary>
    ''' InitializeComponent must run first to build the XAML elements.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub


End Class
