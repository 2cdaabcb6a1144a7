' Creating this class runs InitializeComponent to build its XAML content.
Partial Public Class NutritionEducationContactPage

#Region " Constructor "

    Public Sub New()

        InitializeComponent()

    End Sub

#End Region

End Class
