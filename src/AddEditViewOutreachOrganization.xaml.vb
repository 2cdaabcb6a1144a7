''' <summary>
''' Code-behind whose constructor only loads the view's XAML-defined layout, built on ViewBase.
''' </summary>
Public Class AddEditViewOutreachOrganizationView
    Inherits ViewBase
    
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
