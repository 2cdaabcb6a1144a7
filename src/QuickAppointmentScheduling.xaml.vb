Imports System.Windows.Controls

''' <summary>
''' Interaction logic for QuickAppointmentScheduling.xaml
''' </summary>
Partial Public Class QuickAppointmentSchedulingPanel
    Inherits UserControl
    ''' <summary>
    ''' Anything assigned before InitializeComponent can be overwritten by XAML attributes.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
