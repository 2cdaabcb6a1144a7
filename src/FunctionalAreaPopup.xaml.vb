' Code-behind for a user control whose constructor only builds its XAML-declared layout.
Imports System.Windows.Controls

Public Class FunctionalAreaPopup
    Inherits UserControl
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
