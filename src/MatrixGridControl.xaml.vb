Imports System.Windows.Controls

''' <summary>
''' Headered items control whose layout comes from its paired XAML, loaded by
''' InitializeComponent.
''' </summary>
Public Class MatrixGridControl
    Inherits HeaderedItemsControl

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

End Class
