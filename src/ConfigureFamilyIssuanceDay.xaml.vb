Partial Public Class ConfigureFamilyIssuanceDay
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' After this, RadioButtonSystemSelection starts checked, as set in XAML.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
End Class
