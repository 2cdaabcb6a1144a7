' A user control holding one bindable string, Text, registered as a dependency property whose
' default is an empty string.
Imports System.Windows

Public Class HotkeyInputControl

#Region " Public Variables "

    Public Shared ReadOnly TextProperty As DependencyProperty = DependencyProperty.Register("Text", GetType(String), GetType(HotkeyInputControl), New PropertyMetadata(""))

#End Region

#Region " Public Properties "

    Public Property Text() As String
        Get
            ' XAML bindings call GetValue and SetValue directly, so any logic added to this
            ' wrapper would be skipped.
            Return DirectCast(GetValue(TextProperty), String)
        End Get
        Set(value As String)
            SetValue(TextProperty, value)
        End Set
    End Property

#End Region

#Region " Constructor "

    Public Sub New()
        InitializeComponent()
    End Sub

#End Region

End Class
