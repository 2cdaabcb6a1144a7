Imports System.Windows.Controls

Partial Public Class ReplaceIDCardControl
    Inherits UserControl

    ''' <summary>
    ''' InitializeComponent creates the ert text box; reading ert earlier gives Nothing.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
