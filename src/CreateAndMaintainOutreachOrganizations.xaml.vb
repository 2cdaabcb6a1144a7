''' <summary>
''' Code-behind whose constructor only loads the XAML-defined layout of this ViewBase view.
''' </summary>
Public Class CreateAndMaintainOutreachOrganizationsView
    Inherits ViewBase
    Public Sub New()
        Me.InitializeComponent()
    End Sub

End Class
