Imports System.Windows.Controls

Partial Public Class VendorContactView
    Inherits UserControl

    ''' <summary>
    ''' Code added to this constructor should follow InitializeComponent, once controls exist.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub
End Class
