Imports System.Windows.Controls

Public Class AddAssetsToAppointment
    Inherits UserControl

    ''' <summary>
    ''' Code using named XAML elements must follow InitializeComponent, or they're Nothing.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
