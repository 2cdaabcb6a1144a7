Partial Public Class VendorGeographicAreas
    Inherits ViewBase

    ''' <summary>
    ''' Loads the declared layout; named elements are Nothing before this call.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

End Class
