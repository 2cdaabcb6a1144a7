' Partial class whose constructor builds its controls from the paired XAML markup.
Public Partial Class RiskReasonPopup

    Public Sub New()

        InitializeComponent()

    End Sub

End Class
