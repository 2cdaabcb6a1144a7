Imports System.Windows.Controls

''' <summary>
''' Interaction logic for StaffEventSearch.xaml
''' </summary>
Partial Public Class StaffEventSearchPanel
    Inherits UserControl
    ''' <summary>
    ''' Named XAML elements stay Nothing until InitializeComponent has completed.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
End Class
