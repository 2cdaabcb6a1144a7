''' <summary>
''' A slider for picking a range of values; while read-only it takes no input.
''' </summary>
Public Class MultiSelectSlider
    Inherits System.Windows.Controls.Slider

    Public Shared ReadOnly IsReadOnlyProperty As DependencyProperty = DependencyProperty.Register("IsReadOnly", GetType(Boolean), GetType(MultiSelectSlider), New PropertyMetadata(False, AddressOf OnIsReadOnlyChanged))

    Public Property IsReadOnly As Boolean
        Get
            Return CBool(GetValue(IsReadOnlyProperty))
        End Get
        Set(value As Boolean)
            SetValue(IsReadOnlyProperty, value)
        End Set
    End Property

    Private Shared Sub OnIsReadOnlyChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        DirectCast(d, MultiSelectSlider).IsHitTestVisible = Not CBool(e.NewValue)
    End Sub

End Class
