Imports System.Windows.Controls

''' <summary>
''' Interaction logic for WICStaffSearch.xaml
''' </summary>
Partial Public Class WicStaffSearchPanel
    Inherits UserControl
    ''' <summary>
    ''' Named elements exist only after InitializeComponent; place element access below it.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
