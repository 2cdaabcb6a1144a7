Partial Public Class LocalAgencyWICStaffSearch
    Inherits ViewBase
    ''' <summary>
    ''' Named elements from the XAML stay Nothing until InitializeComponent has run.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
