Imports System.Windows.Controls

Partial Public Class VendorCommunicationAttachmentView
    Inherits UserControl

    ''' <summary>
    ''' Loads the XAML layout; without it, named controls stay Nothing.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

End Class
