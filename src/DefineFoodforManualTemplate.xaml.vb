''' <summary>
''' Code-behind that only loads the view's markup components.
''' </summary>
Public Class DefineFoodManualView

    Public Sub New()
        Me.InitializeComponent()
    End Sub
End Class
