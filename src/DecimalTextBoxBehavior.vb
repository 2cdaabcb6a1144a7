' Restricts a TextBox to decimal number input through an attached IsEnabled property. Changing the
' property re-attaches a PreviewKeyDown filter and a paste filter. OnKeyDown lets digits, editing
' and navigation keys, and Ctrl combinations through, and it checks period keys with HandleDecimal
' so that only one point can exist. Pasting is allowed only when every character passes
' Char.IsNumber, so "12" pastes but "1.5" is cancelled.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input

Public NotInheritable Class DecimalTextBoxBehavior

    Public Shared ReadOnly IsEnabledProperty _
        As DependencyProperty =
            DependencyProperty.RegisterAttached("IsEnabled",
                                                GetType(Boolean),
                                                GetType(DecimalTextBoxBehavior),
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

    Private Shared Sub OnEnabledStateChanged(ByVal sender As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim target As TextBoxBase = TryCast(sender, TextBoxBase)
        If target Is Nothing Then
            Return
        End If

        ' Remove, then add the PreviewKeyDown event handler so that multiple events are not possible.
        target.RemoveHandler(Control.PreviewKeyDownEvent, New KeyEventHandler(AddressOf OnKeyDown))
        DataObject.RemovePastingHandler(target, AddressOf OnClipboardPaste)
        ' Only a boxed Boolean True turns the behavior on. Handlers are always removed first, so
        ' False leaves the box unfiltered and turning the behavior on again never attaches them
        ' twice.
        Dim isEnabled As Boolean = (Not (e.NewValue Is Nothing) AndAlso (e.NewValue.[GetType]() Is GetType(Boolean))) AndAlso CType(e.NewValue, Boolean)

        If isEnabled Then
            target.AddHandler(Control.PreviewKeyDownEvent, New KeyEventHandler(AddressOf OnKeyDown))
            DataObject.AddPastingHandler(target, AddressOf OnClipboardPaste)
        End If
    End Sub


    ' Disallow the paste from occurring if any non-numeric data is in the clipboard.
    Private Shared Sub OnClipboardPaste(ByVal sender As Object, ByVal e As DataObjectPastingEventArgs)
        Dim pastedText As String = TryCast(e.SourceDataObject.GetData(e.FormatToApply), String)

        If Not String.IsNullOrEmpty(pastedText) Then
            If pastedText.Count(Function(ch) (Not Char.IsNumber(ch))) = 0 Then
                Return
            End If
        End If

        e.CancelCommand()
    End Sub

    ' DECIMAL handling - a "." can only exist once in a Decimal Number
    Private Shared Function HandleDecimal(ByVal sender As Object) As Boolean
        ' Looks for a "." outside the current selection, because typing replaces the selected
        ' text. Example: with text "1.5" and the "." selected (start 1, length 1), index 1 is
        ' skipped, so the result is False and a new point is allowed. With no selection every
        ' character is checked. A sender that is not a TextBox always gives False.
        If TypeOf sender Is TextBox Then
            Dim textBox As TextBox = CType(sender, TextBox)
            Dim selectionLength As Integer = textBox.SelectionLength
            Dim selectionStartPosition As Integer = textBox.SelectionStart
            Dim selectionEndPosition As Integer = selectionStartPosition + selectionLength
            Dim counter As Integer
            For counter = 0 To textBox.Text.Length - 1
                If (selectionLength = 0 OrElse counter < selectionStartPosition) OrElse counter >= selectionEndPosition Then
                    If textBox.Text(counter) = "." Then
                        Return True
                    End If
                End If
            Next
        End If
        Return False
    End Function

    Private Shared Sub OnKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        '  DECIMAL entry is allowed on the keyboard
        Dim isShiftPresed As Boolean = Not ((Keyboard.Modifiers And ModifierKeys.Shift) = 0)
        Dim isControlPresed As Boolean = Not ((Keyboard.Modifiers And ModifierKeys.Control) = 0)
        ' Allow: (Numeric Keys or numeric keypad) + Navigation Keys (Arrows)
        If (((e.Key >= Key.D0) AndAlso (e.Key <= Key.D9)) AndAlso Not isShiftPresed) OrElse
                Not (((e.Key <> Key.Back) AndAlso (e.Key <> Key.Delete)) AndAlso ((e.Key <> Key.Left) AndAlso (e.Key <> Key.Right)) AndAlso
                ((e.Key <> Key.Tab) AndAlso (e.Key <> Key.[Decimal]) AndAlso (e.Key <> Key.OemPeriod) AndAlso (e.Key <> Key.Home)) AndAlso
                ((e.Key <> Key.[End]) AndAlso (e.Key <> Key.Enter))) OrElse
                           (e.Key >= Key.NumPad0 AndAlso e.Key <= Key.NumPad9) OrElse isControlPresed Then

            ' Among the passed keys, only the period keys get a further check. Shift with
            ' OemPeriod is blocked, and so is a second point. Example: with text "3.1" and the
            ' caret at the end, pressing Decimal makes HandleDecimal return True, so the key is
            ' dropped.
            If e.Key = Key.Decimal OrElse e.Key = Key.OemPeriod Then
                e.Handled = (e.Key = Key.OemPeriod AndAlso isShiftPresed) OrElse HandleDecimal(sender)
            End If
        Else
            ' Prevent default behavior.
            e.Handled = True
        End If
    End Sub
End Class
