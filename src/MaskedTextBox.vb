Imports System.ComponentModel
Imports System.Text
Imports System.Windows
Imports System.Windows.Input

''' <summary>
''' Text box that runs every Text assignment through Mask and keeps MaskedValue in step with the
''' characters the user actually entered.
''' </summary>
Public Class MaskedTextBox
    Inherits WatermarkTextBox

    Public Shared ReadOnly MaskProperty As DependencyProperty = DependencyProperty.Register("Mask", GetType(String), GetType(MaskedTextBox), New UIPropertyMetadata(Nothing, New PropertyChangedCallback(AddressOf MaskChanged)))

    Public Shared ReadOnly MaskedValueProperty As DependencyProperty = DependencyProperty.Register("MaskedValue", GetType(Object), GetType(MaskedTextBox), New PropertyMetadata(Nothing, New PropertyChangedCallback(AddressOf OnMaskedValueChanged)))

    ''' <summary>
    ''' Replacing Text metadata makes every Text assignment, from typing, binding or code, pass
    ''' through ForceText before it is stored.
    ''' </summary>
    Shared Sub New()
        Dim MetaData = New FrameworkPropertyMetadata()
        MetaData.CoerceValueCallback = New CoerceValueCallback(AddressOf ForceText)
        TextProperty.OverrideMetadata(GetType(MaskedTextBox), MetaData)
    End Sub

    ''' <summary>
    ''' Paste and Cut are refused at CanExecute, so text can only enter through keystrokes that the
    ''' mask provider checks.
    ''' </summary>
    Public Sub New()
        CommandBindings.Add(New CommandBinding(ApplicationCommands.Paste, Nothing, AddressOf CancelCommand))
        CommandBindings.Add(New CommandBinding(ApplicationCommands.Cut, Nothing, AddressOf CancelCommand))
    End Sub

    ''' <summary>
    ''' A new provider is built on every read from Mask and the current Text, or Nothing when Mask
    ''' is Nothing. Edits on it change nothing on screen until RefreshText writes it back.
    ''' </summary>
    Public ReadOnly Property MaskProvider As MaskedTextProvider
        Get
            Dim MyMaskedProvider As MaskedTextProvider = Nothing

            If Me.Mask IsNot Nothing Then
                MyMaskedProvider = New MaskedTextProvider(Me.Mask)
                MyMaskedProvider.Set(Me.Text)
            End If

            Return MyMaskedProvider
        End Get
    End Property

    Public Property Mask As String
        Get
            Return DirectCast(GetValue(MaskProperty), String)
        End Get
        Set(value As String)
            SetValue(MaskProperty, value)
        End Set
    End Property

    Public Property MaskedValue As Object
        Get
            Return GetValue(MaskedValueProperty)
        End Get
        Set(value As Object)
            SetValue(MaskedValueProperty, value)
        End Set
    End Property

    Public Shared Sub OnMaskedValueChanged(ByVal d As System.Windows.DependencyObject, ByVal e As System.Windows.DependencyPropertyChangedEventArgs)
        CType(d, MaskedTextBox).OnMaskedValueChanged(e)
    End Sub

    ''' <summary>
    ''' A Nothing value clears the text. Without a mask the value's ToString is shown as is. Text is
    ''' only assigned when it differs, because each assignment runs ForceText again.
    ''' </summary>
    Public Overridable Sub OnMaskedValueChanged(ByVal e As System.Windows.DependencyPropertyChangedEventArgs)
        If e.NewValue Is Nothing Then
            If Me.Text.Length > 0 Then
                Me.Text = String.Empty
            End If
            If Me.Mask Is Nothing Then
                Return
            End If
        End If

        If Me.Mask IsNot Nothing Then
            Dim MyMaskedProvider As MaskedTextProvider = New MaskedTextProvider(Me.Mask)

            If e.NewValue IsNot Nothing Then
                MyMaskedProvider.Set(e.NewValue.ToString())
            End If

            If Me.Text <> MyMaskedProvider.ToDisplayString() Then
                Me.Text = MyMaskedProvider.ToDisplayString()
            End If
        Else
            If Me.Text <> e.NewValue.ToString() Then
                Me.Text = e.NewValue.ToString()
            End If
        End If


    End Sub

    ''' <summary>
    ''' A new mask re-renders the current text through it and puts the caret at 0.
    ''' </summary>
    Private Shared Sub MaskChanged(ByVal sender As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim textBox = CType(sender, MaskedTextBox)

        Dim provider = textBox.MaskProvider

        If provider IsNot Nothing Then textBox.RefreshText(provider, 0)
    End Sub

    ''' <summary>
    ''' A typed character goes to the next editable slot. It overwrites that slot when Insert is
    ''' toggled and is inserted otherwise. The caret moves on only if the provider accepts the
    ''' character. At the end of the text nothing is inserted and the text is only re-rendered.
    ''' Handled is set so the base TextBox never inserts the raw text.
    ''' </summary>
    Protected Overrides Sub OnPreviewTextInput(ByVal e As System.Windows.Input.TextCompositionEventArgs)
        Dim nextCaretPosition As Integer
        If Me.IsReadOnly Then
            e.Handled = True
        Else
            nextCaretPosition = SelectionStart
            Dim myMaskedProvider = MaskProvider
            If myMaskedProvider Is Nothing Then
                MyBase.OnPreviewTextInput(e)
                Return
            End If

            If nextCaretPosition < Me.Text.Length Then

                nextCaretPosition = GetNextCharacterPosition(nextCaretPosition)

                If Input.Keyboard.IsKeyToggled(Key.Insert) Then
                    If myMaskedProvider.Replace(e.Text, nextCaretPosition) Then
                        nextCaretPosition = nextCaretPosition + 1
                    End If
                Else
                    If myMaskedProvider.InsertAt(e.Text, nextCaretPosition) Then
                        nextCaretPosition = nextCaretPosition + 1
                    End If
                End If
                nextCaretPosition = GetNextCharacterPosition(nextCaretPosition)
            End If

            RefreshText(myMaskedProvider, nextCaretPosition)
            ' Filling the last slot passes focus to the next control.
            If myMaskedProvider.MaskFull And Me.IsKeyboardFocusWithin Then
                Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
            End If
            e.Handled = True
            MyBase.OnPreviewTextInput(e)
        End If
    End Sub

    ''' <summary>
    ''' Delete, Space and Backspace are handled here so the provider can shift the characters after
    ''' the caret. lastPosition is inclusive: start 2 with length 3 removes slots 2 to 4.
    ''' </summary>
    Protected Overrides Sub OnPreviewKeyDown(ByVal e As KeyEventArgs)
        MyBase.OnPreviewKeyDown(e)

        Dim myMaskProvider As MaskedTextProvider = MaskProvider
        If Me.IsReadOnly OrElse myMaskProvider Is Nothing Then Return
        Dim position As Integer = Me.SelectionStart
        Dim length As Integer = Me.SelectionLength
        Dim lastPosition As Integer

        If length = 0 Then
            lastPosition = position
        Else
            lastPosition = position + length - 1
        End If

        If e.Key = Key.Delete AndAlso Me.SelectionStart < Me.Text.Length Then
            If myMaskProvider.RemoveAt(position, lastPosition) Then
                RefreshText(myMaskProvider, position)
            End If

            e.Handled = True
        ElseIf e.Key = Key.Space Then
            If myMaskProvider.InsertAt(" ", position) Then
                RefreshText(myMaskProvider, position)
            End If

            e.Handled = True
        ElseIf e.Key = Key.Back Then
            ' remove a single character if we don't have a selection of characters otherwise remove them all at once
            If position > 0 AndAlso length = 0 Then
                position -= 1

                If myMaskProvider.RemoveAt(position) Then
                    RefreshText(myMaskProvider, position)
                End If
            End If

            ' With a selection, the whole range is removed and the caret goes one left of the
            ' selection start, but never below 0.
            If length <> 0 Then
                If myMaskProvider.RemoveAt(position, lastPosition) Then
                    If position > 0 Then
                        position -= 1
                    End If
                    RefreshText(myMaskProvider, position)
                End If
            End If

            e.Handled = True
        End If

    End Sub

    Private Sub OnMouseUpHandler(ByVal sender As [Object], ByVal e As MouseEventArgs)
    End Sub

    ''' <summary>
    ''' Drops are swallowed so dragged text cannot get round the mask.
    ''' </summary>
    Protected Overrides Sub OnDrop(ByVal e As DragEventArgs)
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Assigning Text runs ForceText. The caret is placed after that so it lands at the given
    ''' position in the new display string.
    ''' </summary>
    Private Sub RefreshText(ByVal provider As MaskedTextProvider, ByVal position As Integer)
        Me.Text = provider.ToDisplayString()
        Me.SelectionStart = position
    End Sub

    ''' <summary>
    ''' Next editable slot at or after startPosition. When none is left, startPosition comes back
    ''' unchanged.
    ''' </summary>
    Private Function GetNextCharacterPosition(ByVal startPosition As Integer) As Integer
        Dim position As Integer = Me.MaskProvider.FindEditPositionFrom(startPosition, True)

        If position = -1 Then
            Return startPosition
        End If

        Return position
    End Function

    ''' <summary>
    ''' Coercion for Text. It stores the entered characters or their number in MaskedValue and
    ''' returns the display string. For example, mask "9999" with "12" displays "12__".
    ''' DisplayedValue is then "12", and the trimmed s "12" gives MaskedValue 12.0.
    ''' </summary>
    Private Shared Function ForceText(ByVal sender As DependencyObject, ByVal value As Object) As Object
        Dim CurrentMaskedTextBox As MaskedTextBox
        CurrentMaskedTextBox = CType(sender, MaskedTextBox)

        'If there is a mask for the textbox here is where we handle it
        'otherwise we just pass the value back, and the casting will be
        'handled by the dependency property tied the the textbox 


        If CurrentMaskedTextBox.Mask IsNot Nothing Then

            ' For some times we will have a mask that can not hold all the characters like( 11a1,000.1, both Textbox and the 
            'MaskedProvider should only display the valid charachters from each other 
            Dim MaskedProvider As New MaskedTextProvider(CurrentMaskedTextBox.Mask)
            'IF THERE IS MASK 
            'Extract the Value form the Mask 
            'Set the MaskedProvider to The Value itself(it only contains out values)
            MaskedProvider.Set(DirectCast(value, String))

            'Now for the OriginalValue(Text) we should loop thought it 
            'unlike above, every valid char will be added to the new string
            'the none aggregated chars will ignored, this will ensure that the orignal value
            'only take valid chars

            Dim DisplayedValue As New StringBuilder()
            'we have to looptrhouther alson the length of the display value just to show the mask 
            Dim l = MaskedProvider.ToDisplayString().Count - 1
            ' The loop jumps i to the next assigned edit slot, so literals and empty slots are
            ' skipped. A result of -1 means none are left.
            Dim i As Integer = 0

            '_________(11 empty after removing the mask chars)
            For i = 0 To l
                'Get the nextFild Position
                'If it is -1 then we no longer have an 
                i = MaskedProvider.FindAssignedEditPositionFrom(i, True)
                If i = -1 Then Exit For
                DisplayedValue.Append(MaskedProvider(i))
            Next
            'just to show the mask
            Dim s As String = MaskedProvider.ToDisplayString()
            'the place Holder1 is _ and the place Holder2 is space for the numerics we have
            s = s.Trim(New Char() {"_"c, " "c, "$"c})

            'If we really do not have any value
            If (CurrentMaskedTextBox.MaskedValue Is Nothing) Then

                ' This numeric branch returns early, so the watermark check below is not reached.
                ' A lone "." is stored as 0.0.
                If IsNumeric(s) Then
                    If s = "." Then
                        CurrentMaskedTextBox.MaskedValue = 0.0
                    Else
                        CurrentMaskedTextBox.MaskedValue = CDbl(s) 'and here we make sure that if we backspace every thing we have and the Textbox is Numeric not to make the MaskedValue equal to Nothing But equal to Zero
                    End If

                    Return MaskedProvider.ToDisplayString()
                Else
                    ' Text that is not numeric and has no assigned characters leaves MaskedValue
                    ' as Nothing.
                    If DisplayedValue.ToString().Length > 0 Then
                        CurrentMaskedTextBox.MaskedValue = DisplayedValue.ToString()
                    End If
                End If
            Else
                'If there is a previous Value 
                'and the New Value is Diff
                If (CurrentMaskedTextBox.MaskedValue.ToString() <> DisplayedValue.ToString()) Then
                    'if the New value is numeric
                    If IsNumeric(s) Then
                        'If the New value is Numeric and is the same as the Old one we do nothing 
                        'Cast take times(it may not even change) so we are saving the time By doing nothing
                        If CurrentMaskedTextBox.MaskedValue.ToString() = s Then
                            ' The number matches the stored value, so no assignment is made and
                            ' OnMaskedValueChanged is not set off again.
                            Return MaskedProvider.ToDisplayString()
                        Else

                            CurrentMaskedTextBox.MaskedValue = CDbl(s) 'because here if not we get inside a dead loop between the data model and the TextBox
                        End If
                    Else
                        CurrentMaskedTextBox.MaskedValue = DisplayedValue.ToString()
                    End If ' if the field is not Numeric
                End If ' if the field is the same 

            End If 'if the last MaskedValue is nothing

            ' With a watermark and no assigned characters, empty text is returned so the watermark
            ' shows instead of prompt characters.
            If CurrentMaskedTextBox.Watermark IsNot Nothing Then
                If DisplayedValue.Length = 0 Then
                    Return String.Empty
                End If
            End If
            Return MaskedProvider.ToDisplayString()

        Else
            'there is no mask
            Return value
        End If

    End Function

    Private Shared Sub CancelCommand(ByVal sender As Object, ByVal e As CanExecuteRoutedEventArgs)
        e.CanExecute = False
        e.Handled = True
    End Sub

End Class
