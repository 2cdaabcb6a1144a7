Imports System.Windows.Controls

''' <summary>
''' Interaction logic for AddFamily.xaml
''' </summary>
Partial Public Class AddFamilyPanel
    Inherits UserControl
    ''' <summary>
    ''' Set properties after InitializeComponent, otherwise XAML attribute values replace them.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
