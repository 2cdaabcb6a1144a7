' Adds an attached IsEnabled property that, when True on a text box, hooks PreviewKeyDown and
' paste handling, and when False detaches both. The paste handler lets through only non-empty text
' made entirely of Char.IsNumber characters. The key handler decides per key whether to mark it
' handled, which stops the key before it reaches the text, and can rewrite the text to prepend a
' minus sign.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input

Public NotInheritable Class NegativeDecimalTextBoxBehavior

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
            GetType(NegativeDecimalTextBoxBehavior), _
            New UIPropertyMetadata(False, AddressOf OnEnabledStateChanged))

    ''' <summary>
    ''' Handlers are always removed before being re-added, so repeated True values never
    ''' double-subscribe and a False value leaves the box unhooked.
    ''' </summary>
    Private Shared Sub OnEnabledStateChanged(sender As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim txt = TryCast(sender, TextBoxBase)
        If txt Is Nothing Then Return

        RemoveHandler txt.PreviewKeyDown, AddressOf OnKeyDown
        DataObject.RemovePastingHandler(txt, AddressOf OnClipboardPaste)

        ' A Nothing or non-Boolean new value is treated as False.
        Dim isEnabled = If(e.NewValue IsNot Nothing AndAlso e.NewValue.[GetType]() = GetType(Boolean), DirectCast(e.NewValue, Boolean), False)

        If isEnabled Then
            AddHandler txt.PreviewKeyDown, AddressOf OnKeyDown
            DataObject.AddPastingHandler(txt, AddressOf OnClipboardPaste)
        End If
    End Sub

    Private Shared Sub OnClipboardPaste(sender As Object, e As DataObjectPastingEventArgs)
        Dim clipboardText = TryCast(e.SourceDataObject.GetData(e.FormatToApply), String)
        If Not String.IsNullOrEmpty(clipboardText) Then
            ' Every character must satisfy Char.IsNumber, so "125" is pasted while "1.5", "-3" or
            ' "12a" are cancelled.
            If clipboardText.Count(Function(ch) Not Char.IsNumber(ch)) = 0 Then
                Return
            End If

        End If
        ' Also reached for empty or non-text clipboard data, which is likewise cancelled.
        e.CancelCommand()
    End Sub

    Private Shared Sub OnKeyDown(sender As Object, e As KeyEventArgs)
        Dim IsShift = (Keyboard.Modifiers And ModifierKeys.Shift) <> 0
        Dim IsCtrl = (Keyboard.Modifiers And ModifierKeys.Control) <> 0

        ' Shift with "." or "-" yields other symbols, so those keys are swallowed too.
        If IsShift AndAlso Not IsCtrl AndAlso (e.Key = Key.OemPeriod OrElse e.Key = Key.OemMinus) Then
            e.Handled = True
            Return
        End If

        If Not ((e.Key >= Key.D0 AndAlso e.Key <= Key.D9 AndAlso Not IsShift) OrElse (e.Key = Key.Back) OrElse (e.Key = Key.Delete) OrElse (e.Key = Key.Left) _
             OrElse (e.Key = Key.Right) OrElse e.Key = Key.Tab OrElse e.Key = Key.Decimal OrElse e.Key = Key.OemPeriod OrElse e.Key = Key.OemMinus OrElse e.Key = Key.Subtract _
             OrElse e.Key = key.Home OrElse e.Key = Key.End OrElse e.Key = Key.Enter OrElse (e.Key >= Key.NumPad0 AndAlso e.Key <= Key.NumPad9)) OrElse IsCtrl Then
            If e.Key = Key.OemPeriod OrElse e.Key = Key.Decimal Then
                If TypeOf sender Is TextBox Then
                    ' A second "." is swallowed when the text already holds one, for example
                    ' "3.1".
                    If CType(sender, TextBox).Text.Contains(".") Then
                        e.Handled = True
                    End If
                End If
            End If
            If e.Key = Key.OemMinus Or e.Key = Key.Subtract Then
                If TypeOf sender Is TextBox Then
                    Dim targetBox As TextBox
                    targetBox = CType(sender, TextBox)
                    ' A "-" already present swallows the key; otherwise non-blank text gets "-"
                    ' prepended, so "12.5" becomes "-12.5", and blank text leaves the key
                    ' unhandled.
                    If targetBox.Text.Contains("-") Then
                        e.Handled = True
                    ElseIf targetBox.Text.Trim.Length > 0 Then
                        targetBox.Text = "-" & targetBox.Text
                        e.Handled = True
                    End If
                End If
            End If
        Else
            e.Handled = True
        End If
    End Sub
End Class
