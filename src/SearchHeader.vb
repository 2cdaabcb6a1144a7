''' <summary>
''' The header of a search screen: the search fields in a row, with the search buttons placed at
''' the side named by ButtonsPlacement.
''' </summary>
Public Class SearchHeader
    Inherits WrapPanel

    Public Shared ReadOnly ButtonsPlacementProperty As DependencyProperty = DependencyProperty.Register("ButtonsPlacement", GetType(HorizontalAlignment), GetType(SearchHeader), New PropertyMetadata(HorizontalAlignment.Left, Sub(d, e) DirectCast(d, SearchHeader).HorizontalAlignment = CType(e.NewValue, HorizontalAlignment)))

    Public Property ButtonsPlacement As HorizontalAlignment
        Get
            Return CType(GetValue(ButtonsPlacementProperty), HorizontalAlignment)
        End Get
        Set(value As HorizontalAlignment)
            SetValue(ButtonsPlacementProperty, value)
        End Set
    End Property

End Class
