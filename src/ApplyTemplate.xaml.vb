Partial Public Class ApplyTemplate
    Inherits ViewBase

    ''' <summary>
    ''' InitializeComponent builds the template combo boxes and calendar host before use.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
