' Attached properties mark controls read-only. Setting IsReadOnly on an element copies the new
' value into the element's ReadOnly attached property, but only when the element's exact runtime
' type is one of a fixed set of controls. ReadOnly is registered as not data-bindable, so
' IsReadOnly is the property to bind or set from markup. Its change callback forwards every change
' through ApplyReadOnlyBehavior, and ReadOnly holds the resulting state, which GetReadOnly
' returns.
Imports System.Windows
Imports System.Windows.Controls

Public Class ReadOnlyBehavior
    ''' <summary>
    ''' NotDataBindable means a binding cannot target this property, so its value comes from local
    ''' sets such as the one in ApplyReadOnlyBehavior.
    ''' </summary>
    Public Shared ReadOnlyProperty As DependencyProperty = DependencyProperty.RegisterAttached("ReadOnly",
                                                                                                GetType(Boolean), GetType(ReadOnlyBehavior),
                                                                                                New FrameworkPropertyMetadata(False, FrameworkPropertyMetadataOptions.NotDataBindable, New PropertyChangedCallback(AddressOf OnReadOnlyChanged)))

    ''' <summary>
    ''' This is the bindable entry point. Each change, including a change back to False, is
    ''' forwarded to ApplyReadOnlyBehavior with the new value.
    ''' </summary>
    Public Shared IsReadOnlyProperty As DependencyProperty = DependencyProperty.RegisterAttached("IsReadOnly",
                                                                                                 GetType(Boolean), GetType(ReadOnlyBehavior),
                                                                                                 New FrameworkPropertyMetadata(False, New PropertyChangedCallback(AddressOf OnIsReadOnlyPropertyChanged)))

    Public Shared Function GetReadOnly(element As DependencyObject) As Boolean
        Return CBool(element.GetValue(ReadOnlyProperty))
    End Function

    Public Shared Sub SetReadOnly(element As DependencyObject, value As Boolean)
        element.SetValue(ReadOnlyProperty, value)
    End Sub

    Private Shared Sub OnReadOnlyChanged(sender As DependencyObject, e As DependencyPropertyChangedEventArgs)

    End Sub


    Public Shared Function GetIsReadOnly(obj As DependencyObject) As Boolean
        Return CBool(obj.GetValue(IsReadOnlyProperty))
    End Function

    Public Shared Sub SetIsReadOnly(obj As DependencyObject, value As Boolean)
        obj.SetValue(IsReadOnlyProperty, value)
    End Sub

    Private Shared Sub OnIsReadOnlyPropertyChanged(obj As DependencyObject, e As DependencyPropertyChangedEventArgs)
        ApplyReadOnlyBehavior(obj, ReadOnlyProperty, CBool(e.NewValue))
    End Sub

    ''' <summary>
    ''' The comparisons use the exact runtime type, so a class derived from, say, CheckBox matches
    ''' no branch and is left unchanged, and objects that are not FrameworkElements are skipped.
    ''' Every matching branch performs the same SetValue of the given property, so the list only
    ''' decides which types receive the value. Example: IsReadOnly set True on a DatePicker sets its
    ''' ReadOnly to True, while on a TextBox nothing happens.
    ''' </summary>
    Private Shared Sub ApplyReadOnlyBehavior(obj As DependencyObject, behavior As DependencyProperty, isReadOnly As Boolean)
        Dim element As FrameworkElement = TryCast(obj, FrameworkElement)

        If element IsNot Nothing Then
            Dim elementType As Type = element.[GetType]
            If elementType Is GetType(CheckBox) Then
                DirectCast(element, CheckBox).SetValue(behavior, isReadOnly)
            ElseIf elementType Is GetType(RadioButton) Then
                DirectCast(element, RadioButton).SetValue(behavior, isReadOnly)
            ElseIf elementType Is GetType(DatePicker) Then
                DirectCast(element, DatePicker).SetValue(behavior, isReadOnly)
            ElseIf elementType Is GetType(ListView) Then
                DirectCast(element, ListView).SetValue(behavior, isReadOnly)
            ElseIf elementType Is GetType(ListBox) Then
                DirectCast(element, ListBox).SetValue(behavior, isReadOnly)
            ElseIf elementType Is GetType(Expander) Then
                DirectCast(element, Expander).SetValue(behavior, isReadOnly)
            ElseIf elementType Is GetType(Primitives.ToggleButton) Then
                DirectCast(element, Primitives.ToggleButton).SetValue(behavior, isReadOnly)
            ElseIf elementType Is GetType(TimePickerControl) Then
                DirectCast(element, TimePickerControl).SetValue(behavior, isReadOnly)
            ElseIf elementType Is GetType(CalendarDayEventButton) Then
                DirectCast(element, CalendarDayEventButton).SetValue(behavior, isReadOnly)
            ElseIf elementType Is GetType(CalendarDayAppointmentButton) Then
                DirectCast(element, CalendarDayAppointmentButton).SetValue(behavior, isReadOnly)
            ElseIf elementType Is GetType(CalendarTimeSlotButton) Then
                DirectCast(element, CalendarTimeSlotButton).SetValue(behavior, isReadOnly)
            End If
        End If
    End Sub

End Class
