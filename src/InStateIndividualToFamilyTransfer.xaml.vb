Partial Public Class InStateIndividualToFamilyTransfer
    Inherits ViewBase
    ''' <summary>
    ''' Builds this ViewBase view from its markup. Add setup after this call.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
End Class
