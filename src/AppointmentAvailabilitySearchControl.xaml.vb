Imports System.Windows.Controls

Partial Public Class AppointmentAvailabilitySearchControl
    Inherits UserControl

    ''' <summary>
    ''' InitializeComponent creates the search form, WICID box and both grids.
    ''' </summary>
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
End Class
