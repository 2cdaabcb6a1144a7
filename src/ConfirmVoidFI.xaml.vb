' Builds the user control by loading its XAML-declared layout through InitializeComponent.
Imports System.Windows
Imports System.Windows.Controls

Partial Public Class ConfirmVoidFiDialog
    Inherits UserControl

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
