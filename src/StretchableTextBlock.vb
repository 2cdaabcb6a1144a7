''' <summary>
''' A Label that shows its Text as wrapping text stretched over the cell (grid cells of the
''' appointment type and monitoring screens).
''' </summary>
Public Class StretchableTextBlock
    Inherits Label

    Public Shared ReadOnly TextProperty As DependencyProperty = DependencyProperty.Register("Text", GetType(String), GetType(StretchableTextBlock), New PropertyMetadata(Nothing, AddressOf OnTextChanged))

    Public Property Text As String
        Get
            Return CStr(GetValue(TextProperty))
        End Get
        Set(value As String)
            SetValue(TextProperty, value)
        End Set
    End Property

    Private Shared Sub OnTextChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        DirectCast(d, StretchableTextBlock).Content = New TextBlock With {.Text = CStr(e.NewValue), .TextWrapping = TextWrapping.Wrap}
    End Sub
End Class
