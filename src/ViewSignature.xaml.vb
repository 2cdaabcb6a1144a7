''' <summary>
''' The markup's x:Class must keep naming this class, Tormevo.Clinic.View.ViewSignature.
''' </summary>
Class ViewSignature
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
End Class
