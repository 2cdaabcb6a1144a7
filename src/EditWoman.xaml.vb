Imports System.Windows

Partial Public Class EditWoman
    Inherits ViewBase

#Region "Constructor"

    ''' <summary>
    ''' InitializeComponent must stay first so XAML elements exist for later code.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub
#End Region

End Class
