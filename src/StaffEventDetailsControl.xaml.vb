Imports System.Windows.Controls

Partial Public Class StaffEventDetailsControl
    Inherits UserControl

    ''' <summary>
    ''' InitializeComponent creates DetailsGrid; earlier access would find it null.
    ''' </summary>
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
End Class
