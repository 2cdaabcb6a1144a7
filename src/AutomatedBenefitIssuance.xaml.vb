' Constructing an instance loads its XAML-declared content through InitializeComponent.
Partial Public Class AutomatedBenefitIssuance

    Public Sub New()
        InitializeComponent()

    End Sub

End Class
