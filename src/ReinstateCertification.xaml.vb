Imports System.Windows.Controls

Partial Public Class ReinstateCertification
    Inherits UserControl
    ''' <summary>
    ''' Creates the markup's grid. Any setup code must follow this call.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
