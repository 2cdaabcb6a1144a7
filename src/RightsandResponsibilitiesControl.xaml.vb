''' <summary>
''' The class name differs from the file name; the markup's x:Class must match it.
''' </summary>
Class RightsAndResponsibilitiesView
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
