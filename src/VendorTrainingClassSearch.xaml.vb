Imports System.Windows.Controls

Partial Public Class VendorTrainingClassSearchView
Inherits UserControl

    ''' <summary>
    ''' x:Class in the XAML must name this class and namespace exactly.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        
        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
