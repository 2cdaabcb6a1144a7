Imports System.Windows.Controls

Partial Public Class GoalsListView
    Inherits UserControl

    ''' <summary>
    ''' InitializeComponent creates MainScrollView; the field stays Nothing until this call
    ''' returns.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
