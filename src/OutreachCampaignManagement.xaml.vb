Partial Public Class OutreachCampaignManagementView
    Inherits ViewBase
    ''' <summary>
    ''' grdSearchResults is Nothing until InitializeComponent has run.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

End Class
