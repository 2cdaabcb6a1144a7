''' <summary>
''' Code-behind whose constructor only loads the XAML-defined layout of this ViewBase view.
''' </summary>
Public Class ManageFundYearEndClosing
    Inherits ViewBase
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
