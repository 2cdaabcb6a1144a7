Imports System.Windows.Controls

Partial Public Class VendorCommunicationExportView
    Inherits UserControl

    ''' <summary>
    ''' Must run before any control named in the XAML is touched.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

End Class
