Imports System.Windows.Controls

Partial Public Class VendorCommunicationPreviewView
    Inherits UserControl

    ''' <summary>
    ''' Builds the layout from XAML; skipping it leaves the control empty.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

End Class
