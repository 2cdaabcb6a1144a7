''' <summary>
''' Base type is UserControl from the XAML root, unlike the ViewBase screens.
''' </summary>
Public Class TrainingDetailsControl

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
