Imports System.Windows.Controls

Partial Public Class ManageTemplateList
    Inherits UserControl

    ''' <summary>
    ''' InitializeComponent must run before any element in this list is used.
    ''' </summary>
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

End Class
