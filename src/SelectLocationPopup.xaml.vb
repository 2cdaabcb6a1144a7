' Code-behind for a plain UserControl rather than a ViewBase subclass; its constructor only loads
' the controls declared in the paired XAML.
Imports System.Windows.Controls

Partial Public Class SelectLocationPopupView
    Inherits UserControl

#Region " Constructors "

    ''' <summary>
    ''' Default Constructor.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.InitializeComponent()

    End Sub

#End Region

End Class
