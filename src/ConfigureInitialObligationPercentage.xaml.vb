''' <summary>
''' Inherits ViewBase explicitly; construction does nothing beyond loading the markup.
''' </summary>
Public Class ConfigureInitialObligationPercentage
    Inherits ViewBase

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

End Class
