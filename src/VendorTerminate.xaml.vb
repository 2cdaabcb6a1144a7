''' <summary>
''' ViewBase-derived view; InitializeComponent in the constructor builds its XAML-declared elements.
''' </summary>
Public Class VendorTerminateView
    Inherits ViewBase

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
