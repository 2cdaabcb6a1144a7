''' <summary>
''' While IsEnabled is True on a text box, it takes digits only (typed or pasted).
''' </summary>
Public NotInheritable Class intTextBoxBehavior

    ''' <summary>
    ''' Defaults to False, so a box accepts any text until this is set; each change of value runs
    ''' OnIsEnabledChanged.
    ''' </summary>
    Public Shared ReadOnly IsEnabledProperty As DependencyProperty = DependencyProperty.RegisterAttached("IsEnabled", GetType(Boolean), GetType(intTextBoxBehavior), New PropertyMetadata(False, AddressOf OnIsEnabledChanged))

    Public Shared Function GetIsEnabled(target As DependencyObject) As Boolean
        Return CBool(target.GetValue(IsEnabledProperty))
    End Function

    Public Shared Sub SetIsEnabled(target As DependencyObject, value As Boolean)
        target.SetValue(IsEnabledProperty, value)
    End Sub

    Private Shared Sub OnIsEnabledChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim box As TextBox = TryCast(d, TextBox)
        ' Other targets keep the value but get no filtering.
        If box Is Nothing Then Return
        ' Both handlers are detached before any attach, so setting True twice never doubles them
        ' and False leaves none.
        RemoveHandler box.PreviewTextInput, AddressOf OnPreviewTextInput
        DataObject.RemovePastingHandler(box, AddressOf OnPasting)
        If CBool(e.NewValue) Then
            AddHandler box.PreviewTextInput, AddressOf OnPreviewTextInput
            DataObject.AddPastingHandler(box, AddressOf OnPasting)
        End If
    End Sub

    Private Shared Sub OnPreviewTextInput(sender As Object, e As TextCompositionEventArgs)
        ' Rejects the input unless every character is a Unicode decimal digit (not only 0-9);
        ' empty text passes.
        e.Handled = Not e.Text.All(AddressOf Char.IsDigit)
    End Sub

    Private Shared Sub OnPasting(sender As Object, e As DataObjectPastingEventArgs)
        Dim text As String = TryCast(e.DataObject.GetData(GetType(String)), String)
        ' Cancels pastes that have no string form, as well as strings holding any non-digit.
        If text Is Nothing OrElse Not text.All(AddressOf Char.IsDigit) Then e.CancelCommand()
    End Sub

End Class
