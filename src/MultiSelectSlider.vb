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
        ' Turning off hit testing stops mouse input on the slider while read-only, and turning it
        ' back on restores it.
        DirectCast(d, MultiSelectSlider).IsHitTestVisible = Not CBool(e.NewValue)
        ' Every read-only change is then passed to SecurityBehaviors with empty event args.
        SecurityBehaviors.OnMultiSelectSliderIsReadOnlyChanged(d, EventArgs.Empty)
    End Sub

    ''' <summary>Simple picks one value; Range picks a range (the slider's selection range).</summary>
    Public Shared ReadOnly SelectionTypeProperty As DependencyProperty = DependencyProperty.Register("SelectionType", GetType(MultiSelectSliderSelectionType), GetType(MultiSelectSlider), New PropertyMetadata(MultiSelectSliderSelectionType.Simple, AddressOf OnModeChanged))

    Public Property SelectionType As MultiSelectSliderSelectionType
        Get
            Return CType(GetValue(SelectionTypeProperty), MultiSelectSliderSelectionType)
        End Get
        Set(value As MultiSelectSliderSelectionType)
            SetValue(SelectionTypeProperty, value)
        End Set
    End Property

    ''' <summary>ByRelativeIndex makes each tick one item: whole steps from 0.</summary>
    Public Shared ReadOnly ItemConversionModeProperty As DependencyProperty = DependencyProperty.Register("ItemConversionMode", GetType(MultiSelectSliderItemConversionMode), GetType(MultiSelectSlider), New PropertyMetadata(MultiSelectSliderItemConversionMode.ByValue, AddressOf OnModeChanged))

    Public Property ItemConversionMode As MultiSelectSliderItemConversionMode
        Get
            Return CType(GetValue(ItemConversionModeProperty), MultiSelectSliderItemConversionMode)
        End Get
        Set(value As MultiSelectSliderItemConversionMode)
            SetValue(ItemConversionModeProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Both mode properties share this callback, so a change to either one recomputes the settings
    ''' from the current values of both. It runs only on a change, so a slider left at Simple and
    ''' ByValue never has these settings applied.
    ''' </summary>
    Private Shared Sub OnModeChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim slider As MultiSelectSlider = DirectCast(d, MultiSelectSlider)
        ' Range turns on the slider's selection range and Simple turns it off.
        slider.IsSelectionRangeEnabled = slider.SelectionType = MultiSelectSliderSelectionType.Range
        ' Only ByRelativeIndex writes these values. Switching back to ByValue leaves Minimum at 0
        ' and both steps at 1, not the earlier values.
        If slider.ItemConversionMode = MultiSelectSliderItemConversionMode.ByRelativeIndex Then
            ' With Minimum 0 and steps of 1, each whole position is one item: with a Maximum of 4,
            ' positions 0 through 4 give five items.
            slider.Minimum = 0
            slider.TickFrequency = 1
            slider.SmallChange = 1
        End If
    End Sub

End Class

''' <summary>
''' Simple is the default of SelectionType.
''' </summary>
Public Enum MultiSelectSliderSelectionType
    Simple
    Range
End Enum

''' <summary>
''' ByValue is the default of ItemConversionMode.
''' </summary>
Public Enum MultiSelectSliderItemConversionMode
    ByValue
    ByRelativeIndex
End Enum
