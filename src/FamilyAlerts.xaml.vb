''' <summary>
''' Interaction logic for FamilyAlerts.xaml
''' </summary>
Partial Public Class FamilyAlerts
    Inherits ViewBase

    ''' <summary>
    ''' The XAML root is local:ViewBase, matching this base class.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
