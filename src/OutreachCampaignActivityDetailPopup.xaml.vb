Imports System.Windows.Controls

Partial Public Class OutreachCampaignActivityDetailPopupView
    Inherits UserControl

    ''' <summary>
    ''' Only loads the XAML; nothing else is set up here.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

End Class
