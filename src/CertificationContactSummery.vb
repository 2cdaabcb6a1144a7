Imports System.Windows.Controls

Partial Public Class ContactSummaryControl
    Inherits UserControl

    ''' <summary>
    ''' InitializeComponent loads ContactSummaryControl.xaml; the named images, cmdNavigate and
    ''' the title label stay Nothing before it runs.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class

Public Class CertificationContactSummery
End Class
