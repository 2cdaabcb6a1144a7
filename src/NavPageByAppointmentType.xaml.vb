''' <summary>
''' Code-behind whose constructor only loads the XAML-defined layout of this ViewBase page.
''' </summary>
Public Class NavPageByAppointmentType
    Inherits ViewBase
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
