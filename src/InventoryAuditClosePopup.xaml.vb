''' <summary>
''' WPF user control; construction only builds the visual tree from its XAML markup.
''' </summary>
Public Class InventoryAuditClosePopupView
    Inherits System.Windows.Controls.UserControl

    Public Sub New()

        InitializeComponent()

    End Sub
End Class
