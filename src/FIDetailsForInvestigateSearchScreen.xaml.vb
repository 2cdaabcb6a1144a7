' ViewBase-derived view whose constructor only loads its XAML-defined content.
Public Partial Class InvestigateSearchDetailsView
    Inherits ViewBase


    Public Sub New()
        InitializeComponent()
    End Sub

End Class
