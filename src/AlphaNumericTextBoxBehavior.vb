Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

''' <summary>
''' Attached behavior that limits a TextBox to letters, digits and spaces when typing, and to
''' letters and digits when pasting.
''' </summary>
Public NotInheritable Class AlphaNumericTextBoxBehavior

    Public Shared ReadOnly IsEnabledProperty _
        As DependencyProperty =
            DependencyProperty.RegisterAttached("IsEnabled",
                                                GetType(Boolean),
                                                GetType(AlphaNumericTextBoxBehavior),
                                                New UIPropertyMetadata(False, AddressOf OnEnabledStateChanged))

    ''' <summary>
    ''' Gets whether or not this behavior is enabled on the specified object
    ''' </summary>
    Public Shared Function GetIsEnabled(ByVal source As DependencyObject) As Boolean
        Return CType(source.GetValue(IsEnabledProperty), Boolean)
    End Function

    ''' <summary>
    ''' Sets whether or not this behavior is enabled on the specified object
    ''' </summary>
    Public Shared Sub SetIsEnabled(ByVal source As DependencyObject, ByVal value As Boolean)
        source.SetValue(IsEnabledProperty, value)
    End Sub

    ''' <summary>
    ''' Runs on every change of IsEnabled; the remove-then-add order keeps at most one
    ''' PreviewKeyDown and one paste handler attached.
    ''' </summary>
    Private Shared Sub OnEnabledStateChanged(ByVal sender As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim target As Primitives.TextBoxBase = TryCast(sender, Primitives.TextBoxBase)
        If target Is Nothing Then
            Return
        End If


        ' Remove, then add the PreviewKeyDown event handler so that multiple events are not possible.
        target.RemoveHandler(Control.PreviewKeyDownEvent, New KeyEventHandler(AddressOf OnKeyDown))
        DataObject.RemovePastingHandler(target, AddressOf OnClipboardPaste)
        ' A null or non-Boolean value counts as disabled.
        Dim isEnabled As Boolean = (Not (e.NewValue Is Nothing) AndAlso (e.NewValue.[GetType]() Is GetType(Boolean))) AndAlso CType(e.NewValue, Boolean)
        If isEnabled Then
            target.AddHandler(Control.PreviewKeyDownEvent, New KeyEventHandler(AddressOf OnKeyDown))
            DataObject.AddPastingHandler(target, AddressOf OnClipboardPaste)
        End If
    End Sub


    ' Disallow the paste from occurring if any non-alphanumeric data is in the clipboard.
    Private Shared Sub OnClipboardPaste(ByVal sender As Object, ByVal e As DataObjectPastingEventArgs)
        ' Empty, missing or non-string clipboard data falls through to the cancel below.
        Dim pastedText As String = TryCast(e.SourceDataObject.GetData(e.FormatToApply), String)

        If Not String.IsNullOrEmpty(pastedText) Then
            ' Char.IsLetterOrDigit rejects spaces, so pasted text containing a space is cancelled
            ' even though Space can be typed.
            If pastedText.Count(Function(ch) (Not Char.IsLetterOrDigit(ch))) = 0 Then
                Return
            End If
        End If

        e.CancelCommand()
    End Sub

    ''' <summary>
    ''' Keys that pass reach the TextBox unchanged; any other key is swallowed by setting Handled.
    ''' </summary>
    Private Shared Sub OnKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        ' Allow: (Numeric Keys or numeric keypad) + (Alpha Keys) + Navigation Keys (Arrows)

        Dim isShiftPresed As Boolean = Not ((Keyboard.Modifiers And ModifierKeys.Shift) = 0)

        ' Top-row digits are refused while Shift is held, which blocks the symbols on those keys.
        ' Letters pass with or without Shift.
        If (((e.Key >= Key.D0) AndAlso (e.Key <= Key.D9)) AndAlso Not isShiftPresed) OrElse
                ((e.Key >= Key.A) AndAlso (e.Key <= Key.Z)) OrElse
                Not (((e.Key <> Key.Back) AndAlso (e.Key <> Key.Delete) AndAlso (e.Key <> Key.Escape)) AndAlso
                        ((e.Key <> Key.Left) AndAlso (e.Key <> Key.Right)) AndAlso
                            ((e.Key <> Key.Tab) AndAlso
                                (e.Key <> Key.Home) AndAlso
                                (e.Key <> Key.Space)) AndAlso
                                   ((e.Key <> Key.[End]) AndAlso (e.Key <> Key.Enter)
                                    )) OrElse
                           (e.Key >= Key.NumPad0 AndAlso e.Key <= Key.NumPad9) Then
            ' Escape is included above so that it still reaches the enclosing window.
            Return
        End If

        ' Prevent default behavior.
        e.Handled = True
    End Sub
End Class
