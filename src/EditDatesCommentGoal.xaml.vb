Imports System.Windows.Controls

Partial Public Class EditDatesCommentGoal
    Inherits UserControl

    ''' <summary>
    ''' The XAML declares only an empty Grid, so this control shows nothing yet.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
