Imports System.Windows.Controls

Public Partial Class HolidaysView
    Inherits UserControl

    ''' <summary>
    ''' Only loads the XAML; this view keeps no state of its own.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
    End Sub

End Class
