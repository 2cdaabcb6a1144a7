''' <summary>
''' Code-behind for a XAML view that only loads its markup through InitializeComponent.
''' </summary>
Public Class ReserveProductItemView

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
