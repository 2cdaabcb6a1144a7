Imports System.Windows.Controls

Partial Public Class AppointmentSearchControl
    Inherits UserControl

    ''' <summary>
    ''' InitializeComponent must run before any named element is touched.
    ''' </summary>
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
End Class
