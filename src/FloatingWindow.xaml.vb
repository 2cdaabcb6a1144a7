Imports System.Windows

Partial Public Class FloatingWindow
    Inherits Window

    Public Shared ReadOnly KeyProperty As DependencyProperty = DependencyProperty.Register("Key", GetType(String), GetType(FloatingWindow), New PropertyMetadata(String.Empty))

    Public Property Key As String
        Get
            Return DirectCast(GetValue(KeyProperty), String)
        End Get
        Set(value As String)
            SetValue(KeyProperty, value)
        End Set
    End Property

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' The height is capped at the primary display's work area, so a tall debug list cannot
        ' push the window past the visible screen.
        Me.MaxHeight = SystemParameters.WorkArea.Height
        ' Add any initialization after the InitializeComponent() call.

    End Sub


End Class
