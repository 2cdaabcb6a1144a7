' Adds an attached IsEnabled property that, when True on a text box, hooks PreviewKeyDown and
' paste handling, and when False detaches both. The paste handler lets through only non-empty text
' made entirely of Char.IsNumber characters. The key handler decides per key whether to mark it
' handled, and can rewrite the text to prepend a minus sign. Neither handler gives a decimal point
' any special treatment.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input

Public NotInheritable Class NegativeNumericTextBoxBehavior

    Public Shared Function GetIsEnabled(source As DependencyObject) As Boolean
        Return source.GetValue(IsEnabledProperty)
    End Function

    Public Shared Sub SetIsEnabled(source As DependencyObject, value As Boolean)
        source.SetValue(IsEnabledProperty, value)
    End Sub

    Public Shared ReadOnly IsEnabledProperty As DependencyProperty = _
        DependencyProperty.RegisterAttached( _
            "IsEnabled", _
            GetType(Boolean), _
            GetType(NegativeNumericTextBoxBehavior), _
            New UIPropertyMetadata(False, AddressOf OnEnabledStateChanged))

    ''' <summary>
    ''' Removing before adding keeps at most one subscription per box, however often the value is
    ''' set.
    ''' </summary>
    Private Shared Sub OnEnabledStateChanged(sender As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim txt = TryCast(sender, TextBoxBase)
        If txt Is Nothing Then Return

        RemoveHandler txt.PreviewKeyDown, AddressOf OnKeyDown
        DataObject.RemovePastingHandler(txt, AddressOf OnClipboardPaste)

        ' A Nothing or non-Boolean new value counts as False, which leaves the box unhooked.
        Dim isEnabled = If(e.NewValue IsNot Nothing AndAlso e.NewValue.[GetType]() = GetType(Boolean), DirectCast(e.NewValue, Boolean), False)

        If isEnabled Then
            AddHandler txt.PreviewKeyDown, AddressOf OnKeyDown
            DataObject.AddPastingHandler(txt, AddressOf OnClipboardPaste)
        End If
    End Sub

    Private Shared Sub OnClipboardPaste(sender As Object, e As DataObjectPastingEventArgs)
        Dim clipboardText = TryCast(e.SourceDataObject.GetData(e.FormatToApply), String)
        If Not String.IsNullOrEmpty(clipboardText) Then
            ' Every character must satisfy Char.IsNumber, so pasting "42" proceeds while "-42" or
            ' "4 2" is cancelled.
            If clipboardText.Count(Function(ch) Not Char.IsNumber(ch)) = 0 Then
                Return
            End If

        End If
        ' Also reached for empty or non-text clipboard data.
        e.CancelCommand()
    End Sub

    Private Shared Sub OnKeyDown(sender As Object, e As KeyEventArgs)
        Dim IsShift = (Keyboard.Modifiers And ModifierKeys.Shift) <> 0
        Dim IsCtrl = (Keyboard.Modifiers And ModifierKeys.Control) <> 0

        If Not ((e.Key >= Key.D0 AndAlso e.Key <= Key.D9 AndAlso Not IsShift) OrElse (e.Key = Key.Subtract) OrElse (e.Key = Key.OemMinus AndAlso Not IsShift) OrElse (e.Key = Key.Back) OrElse (e.Key = Key.Delete) OrElse (e.Key = Key.Left) _
             OrElse (e.Key = Key.Right) OrElse e.Key = Key.Tab OrElse e.Key = Key.End OrElse e.Key = Key.Enter OrElse e.Key = Key.Home OrElse (e.Key >= Key.NumPad0 AndAlso e.Key <= Key.NumPad9)) OrElse IsCtrl Then
            If e.Key = Key.OemMinus Or e.Key = Key.Subtract Then
                If TypeOf sender Is TextBox Then
                    Dim targetBox As TextBox
                    targetBox = CType(sender, TextBox)
                    ' A second "-" is swallowed; with non-blank text such as "42", the text
                    ' becomes "-42" and the key is handled, while blank text lets the key through.
                    If targetBox.Text.Contains("-") Then
                        e.Handled = True
                    Else
                        If targetBox.Text.Trim.Length > 0 Then
                            targetBox.Text = "-" & targetBox.Text
                            e.Handled = True
                        End If
                    End If
                End If
            End If
        Else
            e.Handled = True
        End If
    End Sub
End Class
