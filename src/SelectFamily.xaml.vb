Imports System.Windows.Controls

''' <summary>
''' Interaction logic for SelectFamily.xaml
''' </summary>
Partial Public Class SelectFamily
    Inherits UserControl
    ''' <summary>
    ''' Property values set before InitializeComponent may be overwritten by the XAML.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
