' Code-behind for a user control that only loads its XAML layout.
Imports System.Windows.Controls

Partial Public Class FoodInstrumentsPreview
    Inherits UserControl

    Public Sub New()
        InitializeComponent()
    End Sub


End Class
