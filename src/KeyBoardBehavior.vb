''' <summary>
''' Turns a key binding on or off: while IsEnabled is False its key does nothing (the key is kept
''' and given back when IsEnabled turns True again).
''' </summary>
Public NotInheritable Class KeyBoardBehavior

    Public Shared ReadOnly IsEnabledProperty As DependencyProperty = DependencyProperty.RegisterAttached("IsEnabled", GetType(Boolean), GetType(KeyBoardBehavior), New PropertyMetadata(True, AddressOf OnIsEnabledChanged))
    Private Shared ReadOnly KeptKeyProperty As DependencyProperty = DependencyProperty.RegisterAttached("KeptKey", GetType(Key), GetType(KeyBoardBehavior), New PropertyMetadata(Key.None))

    Public Shared Function GetIsEnabled(target As DependencyObject) As Boolean
        Return CBool(target.GetValue(IsEnabledProperty))
    End Function

    Public Shared Sub SetIsEnabled(target As DependencyObject, value As Boolean)
        target.SetValue(IsEnabledProperty, value)
    End Sub

    Private Shared Sub OnIsEnabledChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim binding As KeyBinding = TryCast(d, KeyBinding)
        If binding Is Nothing Then Return
        If CBool(e.NewValue) Then
            If CType(binding.GetValue(KeptKeyProperty), Key) <> Key.None Then binding.Key = CType(binding.GetValue(KeptKeyProperty), Key)
        ElseIf binding.Key <> Key.None Then
            binding.SetValue(KeptKeyProperty, binding.Key)
            binding.Key = Key.None
        End If
    End Sub

End Class
