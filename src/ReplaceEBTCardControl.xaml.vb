' A WPF user control whose constructor only calls InitializeComponent to load its XAML layout.
Imports System.Windows.Controls

Public Class ReplaceEBTCardControl
    Inherits UserControl

#Region "Methods"
    Public Sub New()

        InitializeComponent()

    End Sub
#End Region

End Class
