' A WPF user control whose constructor only builds its XAML-declared layout through
' InitializeComponent.
Imports System.Windows.Controls

Public Class FoodItemInformationOverrideToolView
    Inherits UserControl

    Public Sub New()

        InitializeComponent()

    End Sub
End Class
