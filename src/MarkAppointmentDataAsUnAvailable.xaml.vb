' Code-behind for the view that marks appointment data as unavailable; its constructor only loads
' the markup.
Imports System.Windows.Controls

Partial Public Class MarkAppointmentUnavailableView
    Inherits ViewBase
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
