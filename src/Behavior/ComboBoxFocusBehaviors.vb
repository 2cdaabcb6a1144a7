Namespace Behavior

    ''' <summary>
    ''' Attached IsActiveBehavior: while True, the combo box closes its drop-down when the focus
    ''' leaves it.
    ''' </summary>
    Public NotInheritable Class CollapseOnLostFocusBehavior

        ''' <summary>
        ''' Defaults to False, so OnIsActiveChanged runs only when a value is set that differs from
        ''' the current one; it attaches or detaches the focus handler.
        ''' </summary>
        Public Shared ReadOnly IsActiveBehaviorProperty As DependencyProperty =
            DependencyProperty.RegisterAttached("IsActiveBehavior", GetType(Boolean), GetType(CollapseOnLostFocusBehavior), New PropertyMetadata(False, AddressOf OnIsActiveChanged))

        Public Shared Function GetIsActiveBehavior(element As DependencyObject) As Boolean
            Return CBool(element.GetValue(IsActiveBehaviorProperty))
        End Function

        Public Shared Sub SetIsActiveBehavior(element As DependencyObject, value As Boolean)
            element.SetValue(IsActiveBehaviorProperty, value)
        End Sub

        ''' <summary>
        ''' Elements that are not combo boxes are ignored. The handler is removed before it may be
        ''' added again, so a combo holds at most one, and setting False detaches it.
        ''' </summary>
        Private Shared Sub OnIsActiveChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
            Dim combo As ComboBox = TryCast(d, ComboBox)
            If combo Is Nothing Then Return
            RemoveHandler combo.LostKeyboardFocus, AddressOf OnLostFocus
            If CBool(e.NewValue) Then AddHandler combo.LostKeyboardFocus, AddressOf OnLostFocus
        End Sub

        ''' <summary>
        ''' LostKeyboardFocus also fires when focus moves to an element inside the combo box.
        ''' IsKeyboardFocusWithin then stays True, so the drop-down closes only once focus has left
        ''' the combo and its parts.
        ''' </summary>
        Private Shared Sub OnLostFocus(sender As Object, e As KeyboardFocusChangedEventArgs)
            Dim combo As ComboBox = DirectCast(sender, ComboBox)
            If Not combo.IsKeyboardFocusWithin Then combo.IsDropDownOpen = False
        End Sub

    End Class

    ''' <summary>
    ''' Attached IsActiveBehavior: while True, the combo box opens its drop-down each time the
    ''' focus enters it.
    ''' </summary>
    Public NotInheritable Class ExpandOnEnterFocusBehavior

        Public Shared ReadOnly IsActiveBehaviorProperty As DependencyProperty =
            DependencyProperty.RegisterAttached("IsActiveBehavior", GetType(Boolean), GetType(ExpandOnEnterFocusBehavior), New PropertyMetadata(False, AddressOf OnIsActiveChanged))

        Public Shared Function GetIsActiveBehavior(element As DependencyObject) As Boolean
            Return CBool(element.GetValue(IsActiveBehaviorProperty))
        End Function

        Public Shared Sub SetIsActiveBehavior(element As DependencyObject, value As Boolean)
            element.SetValue(IsActiveBehaviorProperty, value)
        End Sub

        ''' <summary>
        ''' Uses the same remove-then-add pattern as CollapseOnLostFocusBehavior, so each combo has
        ''' at most one GotKeyboardFocus handler.
        ''' </summary>
        Private Shared Sub OnIsActiveChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
            Dim combo As ComboBox = TryCast(d, ComboBox)
            If combo Is Nothing Then Return
            RemoveHandler combo.GotKeyboardFocus, AddressOf OnGotFocus
            If CBool(e.NewValue) Then AddHandler combo.GotKeyboardFocus, AddressOf OnGotFocus
        End Sub

        ''' <summary>
        ''' Runs on every focus entry, including moves between the combo's own parts. A disabled
        ''' combo is left closed, and a drop-down that is already open is not set again.
        ''' </summary>
        Private Shared Sub OnGotFocus(sender As Object, e As KeyboardFocusChangedEventArgs)
            Dim combo As ComboBox = DirectCast(sender, ComboBox)
            If combo.IsEnabled AndAlso Not combo.IsDropDownOpen Then combo.IsDropDownOpen = True
        End Sub

    End Class

    ''' <summary>
    ''' Attached IsActiveBehavior: while True, the combo box opens its drop-down the first time the
    ''' focus enters it (not again after that).
    ''' </summary>
    Public NotInheritable Class ExpandOnFirstFocusBehavior

        Public Shared ReadOnly IsActiveBehaviorProperty As DependencyProperty =
            DependencyProperty.RegisterAttached("IsActiveBehavior", GetType(Boolean), GetType(ExpandOnFirstFocusBehavior), New PropertyMetadata(False, AddressOf OnIsActiveChanged))

        Public Shared Function GetIsActiveBehavior(element As DependencyObject) As Boolean
            Return CBool(element.GetValue(IsActiveBehaviorProperty))
        End Function

        Public Shared Sub SetIsActiveBehavior(element As DependencyObject, value As Boolean)
            element.SetValue(IsActiveBehaviorProperty, value)
        End Sub

        ''' <summary>
        ''' Because the handler is removed and then added again, changing the value from False back
        ''' to True re-arms the one-time opening.
        ''' </summary>
        Private Shared Sub OnIsActiveChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
            Dim combo As ComboBox = TryCast(d, ComboBox)
            If combo Is Nothing Then Return
            RemoveHandler combo.GotKeyboardFocus, AddressOf OnGotFocus
            If CBool(e.NewValue) Then AddHandler combo.GotKeyboardFocus, AddressOf OnGotFocus
        End Sub

        ''' <summary>
        ''' The handler detaches itself on its first run, so later focus entries leave the drop-down
        ''' alone. It detaches even when the combo is disabled, so a combo that is disabled at its
        ''' first focus is not opened by this behavior unless IsActiveBehavior goes False and then
        ''' True again.
        ''' </summary>
        Private Shared Sub OnGotFocus(sender As Object, e As KeyboardFocusChangedEventArgs)
            Dim combo As ComboBox = DirectCast(sender, ComboBox)
            RemoveHandler combo.GotKeyboardFocus, AddressOf OnGotFocus
            If combo.IsEnabled Then combo.IsDropDownOpen = True
        End Sub

    End Class

End Namespace
