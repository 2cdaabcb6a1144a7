Public Class SampleContent2

    ''' <summary>
    ''' Columns MyCol1 through MyCol3 are reachable only after InitializeComponent runs.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
End Class
