Partial Public Class OutreachCampaignDetailView
    Inherits ViewBase

    ''' <summary>
    ''' grdActivityResults is Nothing until InitializeComponent has run.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub


End Class
