' Constructs a UserControl by instantiating the elements its XAML declares.
Imports System.Windows
Imports System.Windows.Controls

Public Partial Class SystemProcessPicture
    Inherits UserControl

    Public Sub New()
        InitializeComponent()
    End Sub
End Class
