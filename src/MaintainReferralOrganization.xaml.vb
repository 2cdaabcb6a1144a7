Public Class MaintainReferralOrganization
    Inherits ViewBase

    ''' <summary>
    ''' Named XAML elements are Nothing until InitializeComponent runs, so use them only
    ''' afterward.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
