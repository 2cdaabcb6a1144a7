' View deriving from ViewBase whose constructor only loads its XAML.
Partial Public Class NumberBasedAppointmentSlotTemplateView
    Inherits ViewBase

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
