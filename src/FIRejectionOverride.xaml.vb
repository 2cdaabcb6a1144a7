' UserControl code-behind; construction only runs InitializeComponent to build the XAML element
' tree.
Imports System.Windows.Controls

Public Partial Class RejectionOverrideView
    Inherits UserControl

    Public Sub New()
        InitializeComponent()
    End Sub
End Class
