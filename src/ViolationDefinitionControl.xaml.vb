''' <summary>
''' The base type is set by the XAML root element, UserControl.
''' </summary>
Public Class ViolationDefinitionControlView

    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
