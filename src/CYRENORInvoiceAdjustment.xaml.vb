' Code-behind for a WPF view that only loads its designer layout.
Imports System.Windows
Imports System.Windows.Controls

Public Class CYRENORInvoiceAdjustment

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
