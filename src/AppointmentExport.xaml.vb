Imports System.Windows.Controls

Public Class AppointmentExport
    Inherits ViewBase

    ''' <summary>
    ''' The ViewBase constructor runs before this, so the XAML overrides its settings.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
