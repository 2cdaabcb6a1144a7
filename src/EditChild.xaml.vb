Imports Tormevo.Clinic.ViewModel

''' <summary>
''' Interaction logic for EditChild.xaml
''' </summary>
Partial Public Class EditChild
    Inherits ViewBase

    ''' <summary>
    ''' InitializeComponent must run first so the named EditChildGrid exists.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
