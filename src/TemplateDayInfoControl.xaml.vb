Imports System.Windows.Controls

Partial Public Class TemplateDayInfoControl
    Inherits UserControl

    ''' <summary>
    ''' InitializeComponent creates the TemplateDayInfoDetails items control used by this view.
    ''' </summary>
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
End Class
