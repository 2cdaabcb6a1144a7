Partial Public Class BreastfeedingPeerCounseling

    Inherits ViewBase

    ''' <summary>
    ''' InitializeComponent creates MainLayoutGrid and InfantListBox; both fields stay Nothing
    ''' until it runs.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
