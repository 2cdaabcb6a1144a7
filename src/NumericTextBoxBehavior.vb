Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input

''' <summary>
''' Numeric Text Box (no spinner, only numeric keys allowed)
''' </summary>
Public NotInheritable Class NumericTextBoxBehavior

    ''' <summary>
    ''' Identifies the IsEnabled attached property
    ''' </summary>
    Public Shared ReadOnly IsEnabledProperty As DependencyProperty = DependencyProperty.RegisterAttached( _
        "IsEnabled", _
        GetType(Boolean), _
        GetType(NumericTextBoxBehavior), _
        New UIPropertyMetadata(False, New PropertyChangedCallback(AddressOf OnEnabledStateChanged)))

    ''' <summary>
    ''' Gets the IsEnabled attached property for the specified object.
    ''' </summary>
    ''' <param name="source"></param>
    ''' <returns></returns>
    Public Shared Function GetIsEnabled(ByVal source As DependencyObject) As Boolean
        Return source.GetValue(IsEnabledProperty)
    End Function

    ''' <summary>
    ''' Sets the IsEnabled attached property for the specified object.
    ''' </summary>
    ''' <param name="source"></param>
    ''' <param name="value"></param>

    Public Shared Sub SetIsEnabled(ByVal source As DependencyObject, ByVal value As Boolean)
        source.SetValue(IsEnabledProperty, value)
    End Sub

    ''' <summary>
    ''' When the IsEnabled attached property is changed on a TextBox, we need to set up a hook to up the KeyDown event so that we can filter only numeric characters.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>

    Private Shared Sub OnEnabledStateChanged(ByVal sender As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim targetTextBox As TextBoxBase = TryCast(sender, TextBoxBase)
        ' Objects that are not a TextBoxBase are ignored.
        If targetTextBox Is Nothing Then Return

        ' Remove existing handler (should one exist)

        RemoveHandler targetTextBox.PreviewKeyDown, AddressOf OnKeyDown
        ' Handlers are removed before any re-add, so setting IsEnabled to True repeatedly
        ' never stacks duplicate subscriptions.
        DataObject.RemovePastingHandler(targetTextBox, AddressOf OnClipboardPaste)

        ' Anything other than a boxed Boolean counts as disabled.
        Dim enabled As Boolean = If(Not e.NewValue Is Nothing AndAlso e.NewValue.[GetType]() Is GetType(Boolean), CBool(e.NewValue), False)

        If enabled Then
            AddHandler targetTextBox.PreviewKeyDown, AddressOf OnKeyDown
            DataObject.AddPastingHandler(targetTextBox, AddressOf OnClipboardPaste)
        End If
    End Sub

    Private Shared Sub OnClipboardPaste(ByVal sender As Object, ByVal e As DataObjectPastingEventArgs)
        ' Non-text or empty paste is cancelled. A single non-numeric character cancels the
        ' whole paste, so "-" or "." block it.
        Dim data As String = TryCast(e.SourceDataObject.GetData(e.FormatToApply), String)
        If Not String.IsNullOrEmpty(data) Then
            ' Char.IsNumber also accepts non-ASCII numeric characters, which the key filter
            ' does not.
            If data.Count(Function(ch As Char) Not Char.IsNumber(ch)) = 0 Then Return
        End If
        e.CancelCommand()
    End Sub

    ''' <summary>
    ''' This handler checks the key that's been pressed to ensure that it's a numeric value. If it isn't, then the e.Handled is set to true to prevent the character being displayed.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Shared Sub OnKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        ' Runs on PreviewKeyDown, so Handled stops the key before the TextBox sees it.
        ' Shift+digit is blocked because it types symbols. Any Ctrl combination passes, so
        ' copy, cut and paste work and pasted text is filtered separately.
        Dim pressedKey As Key = e.Key
        Dim hasShift As Boolean = (Keyboard.Modifiers And ModifierKeys.Shift) <> 0
        Dim hasCtrl As Boolean = (Keyboard.Modifiers And ModifierKeys.Control) <> 0

        ' Allow: 
        ' D0 - D9 without shift
        ' Backspace, Delete, Escape, Arrows, Home, End, Enter, Tab
        ' NumPad 0 - NumPad9
        ' anything with Ctrl
        If Not _
            ((((pressedKey >= Key.D0 AndAlso pressedKey <= Key.D9 AndAlso Not hasShift) OrElse pressedKey = Key.Back OrElse pressedKey = Key.Delete _
            OrElse pressedKey = Key.Escape OrElse pressedKey = Key.Left OrElse pressedKey = Key.Right OrElse pressedKey = Key.Tab _
            OrElse pressedKey = Key.Home OrElse pressedKey = Key.[End] OrElse pressedKey = Key.Enter) OrElse _
            ((pressedKey >= Key.NumPad0 AndAlso pressedKey <= Key.NumPad9))) _
            OrElse hasCtrl) _
            Then e.Handled = True
    End Sub
End Class
