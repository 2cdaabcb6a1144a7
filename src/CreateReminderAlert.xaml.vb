''' <summary>
''' WPF user control whose constructor does nothing beyond loading its XAML-defined layout.
''' </summary>
Public Class CreateReminderAlertView
    Inherits System.Windows.Controls.UserControl

    Public Sub New()

        InitializeComponent()

    End Sub
End Class
