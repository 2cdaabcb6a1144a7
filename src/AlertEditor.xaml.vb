Public Class AlertEditorView
    ''' <summary>
    ''' The markup's x:Class names AlertEditorView. Keep InitializeComponent first.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
End Class
