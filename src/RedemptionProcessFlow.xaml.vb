Imports System.Windows

Public Partial Class RedemptionProcessFlow
    Inherits ViewBase
    ''' <summary>
    ''' Loads the XAML layout; any code using its content must come after this call.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
