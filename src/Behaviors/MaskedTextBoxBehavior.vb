Imports System.ComponentModel
Imports System.Windows.Controls
Imports System.Windows
Imports System.Windows.Input
Imports System.Text.RegularExpressions

Namespace Behaviors

    ''' <summary>
    ''' Attaches to a TextBox and keeps its text aligned to the parsed mask. Each text position
    ''' corresponds to one entry of _maskarray, and typed input overwrites characters instead of
    ''' inserting them.
    ''' </summary>
    Public NotInheritable Class MaskedTextBoxBehavior
        Inherits Interactivity.Behavior(Of TextBox)

        Public Enum PadEmptyCharacter
            InferCharacter
            UseUnderscore
        End Enum

        ''' <summary>
        ''' A mask entry whose first character is one of these accepts input. Any other entry is a
        ''' literal. "_" is both a wildcard and the UseUnderscore pad character.
        ''' </summary>
        Private Const _wildcards As String = "#&@_><!^"

        'makes it easy for someone to look this up if he has made a change to the base UI element
        Public Shared Instances As New Dictionary(Of UIElement, MaskedTextBoxBehavior)

#Region " Dependency Properties "
        ''' <summary>
        ''' Simple backing property that defines the input mask rules for text
        ''' (eg, (#)### ###-#### for a US phone number). Refer to the
        ''' MaskedTextBox control for more details on possible mask characters.
        ''' </summary>
        Public Shared ReadOnly EditMaskProperty As DependencyProperty =
            DependencyProperty.Register("EditMask", GetType(String), GetType(MaskedTextBoxBehavior),
            New PropertyMetadata(Nothing, AddressOf OnEditMaskChanged))

        ''' <summary>
        ''' Used to pull out the text unfiltered by the Edit Mask
        ''' </summary>
        Public Shared ReadOnly RawTextProperty As DependencyProperty =
            DependencyProperty.Register("RawText", GetType(String), GetType(MaskedTextBoxBehavior),
            New PropertyMetadata(Nothing, AddressOf OnRawTextChanged))

        ''' <summary>
        ''' Describes the rule employed when padding out the text to match
        ''' the total length required by the mask. The default setting is
        ''' to infer the padding character from the mask on a per-character 
        ''' basis (see PadEmptyCharacter.InferCharacter for details).
        ''' </summary>
        Public Shared ReadOnly PadEmptyBehaviorProperty As DependencyProperty =
            DependencyProperty.Register("PadEmptyBehavior", GetType(PadEmptyCharacter), GetType(MaskedTextBoxBehavior),
            New PropertyMetadata(PadEmptyCharacter.InferCharacter))

        ''' <summary>
        ''' Default setting of false ensures input maintains the casing 
        ''' present in the original edit mask. Setting to true will force
        ''' input casing to match the case of the letters supplied with
        ''' the edit mask, not the user's actual input.
        ''' </summary>
        Public Shared ReadOnly MatchCaseToMaskProperty As DependencyProperty =
            DependencyProperty.Register("MatchCaseToMask", GetType(Boolean), GetType(MaskedTextBoxBehavior),
            New PropertyMetadata(False))
#End Region

#Region " CLR Property Wrappers "
        Public Property EditMask As String
            Get
                Return DirectCast(GetValue(EditMaskProperty), String)
            End Get
            Set(ByVal value As String)
                SetValue(EditMaskProperty, value)
            End Set
        End Property

        ''' <summary>
        ''' Returns the text value minus the literals
        ''' </summary>
        Public Property RawText As String
            Get
                Return DirectCast(GetValue(RawTextProperty), String)
            End Get
            Set(ByVal value As String)
                SetValue(RawTextProperty, value)
            End Set
        End Property

        Public Property PadEmptyBehavior As PadEmptyCharacter
            Get
                Return DirectCast(GetValue(PadEmptyBehaviorProperty), PadEmptyCharacter)
            End Get
            Set(ByVal value As PadEmptyCharacter)
                SetValue(PadEmptyBehaviorProperty, value)
            End Set
        End Property

        Public Property MatchCaseToMask As Boolean
            Get
                Return CBool(GetValue(MatchCaseToMaskProperty))
            End Get
            Set(ByVal value As Boolean)
                SetValue(MatchCaseToMaskProperty, value)
            End Set
        End Property

        Private Property CaretIndex As Integer
            Get
                Return AssociatedObject.SelectionStart
            End Get
            Set(ByVal value As Integer)
                AssociatedObject.SelectionStart = value
            End Set
        End Property
#End Region

        ''' <summary>
        ''' if the mask is /#(###)/ ### - ####, the text property will look like:
        ''' (___)___-____
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property MaskCompliantEmptyText As String
            Get
                ' Before any mask has been parsed there are no positions, so the empty text is "".
                If _maskarray Is Nothing Then
                    Return ""
                End If
                Dim returnstring As String = ""
                For i As Integer = 0 To _maskarray.Count - 1
                    ' e.g. mask "(###)" gives "(000)" under InferCharacter, because "#" pads with
                    ' "0". Under UseUnderscore it gives "(___)".
                    returnstring += MaskCharacterDefault(_maskarray(i))
                Next
                Return returnstring
            End Get
        End Property

#Region " Public Methods "
        Public Function StripLiterals(ByVal text As String) As String
            Dim returntext As String = ""
            ' Needs a parsed mask. Stops at the shorter of mask and text, so characters past the
            ' mask length are dropped, e.g. mask "##/##" with text "12/34" gives "1234".
            For i As Integer = 0 To Math.Min(_maskarray.Count, text.Length) - 1
                If Not isPositionALiteral(i) Then
                    returntext += text.Chars(i)
                End If
            Next
            Return returntext
        End Function

        ''' <summary>
        ''' Inverse of StripLiterals: j counts raw characters consumed. Short input is padded with
        ''' mask defaults and extra raw characters are ignored, e.g. mask "##/##" with "12" gives
        ''' "12/00" under InferCharacter.
        ''' </summary>
        Public Function ExpandLiterals(ByVal text As String) As String
            Dim returntext As String = ""
            Dim j As Integer = 0
            For i As Integer = 0 To _maskarray.Count - 1
                If isPositionALiteral(i) Then
                    returntext += MaskCharacterDefault(_maskarray(i))
                Else
                    If text.Length > j Then
                        returntext += text.Chars(j)
                    Else
                        returntext += MaskCharacterDefault(_maskarray(i))
                    End If
                    j += 1
                End If
            Next
            Return returntext
        End Function
#End Region

#Region " Mask Property Handlers "
        ''' <summary>
        ''' The shared callback only routes to the instance that owns the property.
        ''' </summary>
        Private Shared Sub OnEditMaskChanged(ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
            DirectCast(d, MaskedTextBoxBehavior).OnEditMaskChanged(e)
        End Sub

        Private Shared Sub OnRawTextChanged(ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
            Dim b As MaskedTextBoxBehavior = DirectCast(d, MaskedTextBoxBehavior)
            Dim value As String = If(DirectCast(e.NewValue, String), "")
            If b.AssociatedObject Is Nothing OrElse b._maskarray Is Nothing Then Return
            If b.StripLiterals(b.AssociatedObject.Text) = value Then Return
            b.AssociatedObject.Text = b.ExpandLiterals(value)
        End Sub

        ''' <summary>
        ''' One entry per text position. A bracket group is a single entry several characters long.
        ''' </summary>
        Private _maskarray As List(Of String) = Nothing
        ''' <summary>
        ''' Indexed by the same positions as _maskarray. Each slot is Nothing (no rule), a regex, or
        ''' ".novalidation" (a boundary that is never checked).
        ''' </summary>
        Private _validatearray As List(Of String) = Nothing

        Private Sub OnEditMaskChanged(ByVal e As DependencyPropertyChangedEventArgs)
            ' Parse before padding, since padding reads _maskarray.
            ParseMask(EditMask)
            ' A RawText given before the mask or the TextBox is shown now, not overwritten by padding.
            If RawText IsNot Nothing Then OnRawTextChanged(Me, New DependencyPropertyChangedEventArgs(RawTextProperty, Nothing, RawText))
            PadTextToEditMask()
        End Sub
#End Region

#Region " Text & Event Handlers "
        ''' <summary>
        ''' Make sure attached properties are cleaned up by WPF automatically
        ''' </summary>
        ''' <remarks></remarks>
        Protected Overrides Sub OnAttached()
            MyBase.OnAttached()
            AddHandler AssociatedObject.TextChanged, AddressOf MaskedTextBoxBehavior_TextChanged
            AddHandler AssociatedObject.KeyDown, AddressOf MaskedTextBoxBehavior_KeyDown
            AddHandler AssociatedObject.SelectionChanged, AddressOf MaskedTextBoxBehavior_SelectionChanged
            AddHandler AssociatedObject.Loaded, AddressOf MaskedTextBoxBehavior_Loaded
            AddHandler AssociatedObject.Unloaded, AddressOf MaskedTextBoxBehavior_Unloaded
            ' Assigning through the indexer means a second behavior on the same TextBox replaces
            ' the entry instead of throwing.
            Instances(AssociatedObject) = Me
            If RawText IsNot Nothing Then OnRawTextChanged(Me, New DependencyPropertyChangedEventArgs(RawTextProperty, Nothing, RawText))
            ' The mask can be set before a TextBox is attached, and PadTextToEditMask returns
            ' early in that case, so padding is repeated here.
            PadTextToEditMask()
        End Sub

        Protected Overrides Sub OnDetaching()
            MyBase.OnDetaching()
            RemoveHandler AssociatedObject.TextChanged, AddressOf MaskedTextBoxBehavior_TextChanged
            RemoveHandler AssociatedObject.KeyDown, AddressOf MaskedTextBoxBehavior_KeyDown
            RemoveHandler AssociatedObject.SelectionChanged, AddressOf MaskedTextBoxBehavior_SelectionChanged
            RemoveHandler AssociatedObject.Loaded, AddressOf MaskedTextBoxBehavior_Loaded
            RemoveHandler AssociatedObject.Unloaded, AddressOf MaskedTextBoxBehavior_Unloaded
            'less important than how easy it is to add the instance to the dictionary, but it seems prudent
            Instances.Remove(AssociatedObject)
        End Sub

        Private Sub MaskedTextBoxBehavior_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs)
            Instances(AssociatedObject) = Me
        End Sub

        Private Sub MaskedTextBoxBehavior_Unloaded(ByVal sender As Object, ByVal e As RoutedEventArgs)
            Instances.Remove(AssociatedObject)
        End Sub

        Private Sub MaskedTextBoxBehavior_TextChanged(ByVal sender As Object, ByVal e As TextChangedEventArgs)
            If _maskarray IsNot Nothing Then SetCurrentValue(RawTextProperty, StripLiterals(AssociatedObject.Text))
            ' Edits made by this behavior raise TextChanged again; the flag keeps those from being
            ' treated as user input.
            If _ProcessingKeystrokes Then Return
            _ProcessingKeystrokes = True
            ' Only a jump of two or more characters, such as a paste or a programmatic Text
            ' assignment, is repositioned here. One-character changes are left to KeyDown and
            ' SelectionChanged.
            If Math.Abs(_LastLength - AssociatedObject.Text.Length) > 1 Then
                ' Set caret position to valid place. 
                PositionAtNextEditable(True)
                ' Save current state 
                SaveNavState()
            End If
            _ProcessingKeystrokes = False
        End Sub

        ''' <summary>
        ''' Only ever pads. Text longer than the mask is left as it is.
        ''' </summary>
        Private Sub PadTextToEditMask()
            ' Returns while not attached or before a mask is parsed, since either may come first.
            If AssociatedObject Is Nothing OrElse _maskarray Is Nothing Then Return
            If AssociatedObject.Text.Length < _maskarray.Count Then
                Dim text As String = AssociatedObject.Text
                For i As Integer = AssociatedObject.Text.Length To _maskarray.Count - 1
                    text += MaskCharacterDefault(_maskarray(i))
                Next
                AssociatedObject.Text = text
            End If


        End Sub

        Private Sub MaskedTextBoxBehavior_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
            'handle selection changes (since single character selection
            'doesn't trigger an keycode on its own)

            'don't ever allow a selection greater than a single character
            Dim nk As Key = Key.None
            ' This clamp sits before the re-entrancy guard so it applies even while the behavior
            ' itself is editing.
            If AssociatedObject.SelectionLength > 1 Then
                AssociatedObject.SelectionLength = 1
            End If

            If _ProcessingKeystrokes Then Return
            _ProcessingKeystrokes = True

            'if we're selecting some text, the best way to 
            'handle this is just to move forward and deselect it

            If AssociatedObject.SelectionLength = 1 Then
                ' A one-character selection with an unmoved caret is turned into a step forward
                ' with no selection.
                If CaretIndex = _LastPosition Then CaretIndex += 1
                AssociatedObject.SelectionLength = 0
            End If

            'editmode always changes selection length to prevent selection
            'and so don't rely on it.
            'simplify lives by changing your view to relative terms on
            'a fairly dumb character-editing machine

            'the basic approach here is to figure out what you should 
            'have pressed to get from one selection cursor to another
            'this probably is not the best way to do this because
            'we lose a lot of other input information through this 
            'approach, but it makes it very easy and generic
            If _LastLength = AssociatedObject.Text.Length _
              AndAlso CaretIndex <> _LastPosition Then
                'position is forced, user can't do anything unexpected
                'just pick a navigation direction to force a function call
                If CaretIndex = 0 Then
                    nk = Key.Home
                ElseIf CaretIndex < _LastPosition Then
                    nk = Key.Left
                End If

                ' Checked after the Home/Left branch, so a caret at the end always maps to End.
                If CaretIndex = AssociatedObject.Text.Length Then
                    nk = Key.End
                ElseIf CaretIndex > _LastPosition _
                  OrElse (CaretIndex = _LastPosition _
                          AndAlso AssociatedObject.SelectionLength > 0) Then
                    nk = Key.Right
                End If
            End If

            'if the text length changed, then they deleted or backspaced
            If _LastLength > AssociatedObject.Text.Length Then
                ' The text shrank. If the caret moved back it was a backspace; if it stayed put it
                ' was a delete.
                If CaretIndex < _LastPosition Then
                    nk = Key.Back
                End If
                If CaretIndex = _LastPosition Then
                    nk = Key.Delete
                End If
            End If

            If nk <> Key.None Then
                ' The key here is inferred from the caret and length change, not actually pressed.
                ProcessNavigationKeystrokes(nk)
            End If

            'prep for next movement
            SaveNavState()
            ' Padding runs while the guard is still set, so the TextChanged it raises is ignored.
            PadTextToEditMask()
            _ProcessingKeystrokes = False

        End Sub

        Private Sub SaveNavState()
            _LastPosition = CaretIndex
            _LastLength = AssociatedObject.Text.Length
        End Sub

        Private Sub MaskedTextBoxBehavior_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs)
            'KeyDown needed to capture arrow and delete keys not caught by the keypress
            'event. KeyDown also handles getting the event before pressing the Tab
            'key, which we would otherwise have to manually implement ourselves,
            'including whether moving forward or backward based on Shift+Tab
            _ProcessingKeystrokes = True
            ' In an editable box, a key whose character is not a control character is handled entirely
            ' here and marked handled so the TextBox never inserts it. Other keys keep their default handling.
            If Not AssociatedObject.IsReadOnly AndAlso Not Char.IsControl(KeyEventArgsExtensions.ToChar(e)) Then
                ProcessInputKeystrokes(e)
                'we've handled the key.   It does not need to be processed by the
                'Keydown
                e.Handled = True
            End If
            ' Records caret and length after this keystroke so the next SelectionChanged compares
            ' against it.
            SaveNavState()
            _ProcessingKeystrokes = False
        End Sub

        ''' <summary>
        ''' Re-entrancy guard shared by the TextChanged, SelectionChanged and KeyDown handlers.
        ''' </summary>
        Private _ProcessingKeystrokes As Boolean = False

        ''' <summary>
        ''' Called with keys synthesized by SelectionChanged as well as real ones.
        ''' </summary>
        Private Sub ProcessNavigationKeystrokes(ByVal k As Key)
            'handle the other keys
            Dim c As Char
            Dim pos As Integer
            Select Case k
                Case Key.Home
                    'positioning to the first editable spot in the field
                    CaretIndex = 0
                    PositionAtNextEditable(True)
                Case Key.Left
                    'pretty simple, move to the left until you find an edit position
                    'collapse the navigation with a shift+left next time.
                    'Make sure you skip past literals when going backwards (the editmask
                    'is actually applied to the end of the text in reverse order).
                    'consider a date mask
                    '_ _/_ _/_ _ _ _
                    'position 0-1 is month, 2 = / (predefined literal), so if you are at position 3
                    'and move left, you will actually move 2 points to the left, not just one.
                    Dim startingpos As Integer = CaretIndex

                    ' Shift+Left jumps to the first editable position after the previous literal,
                    ' stepping further back if that is where the caret started. e.g. in
                    ' "__/__/____" from 6: p=5 finds literal 5, which gives editable 6, the start,
                    ' so it loops; p=4 finds literal 2, which gives caret 3.
                    If (Keyboard.Modifiers And ModifierKeys.Shift) = ModifierKeys.Shift Then
                        'user wants all the stuff between the current point and position 0
                        Dim p As Integer = startingpos
                        Dim prevedit As Integer = 0
                        Dim prevliteral As Integer = 0
                        Do
                            p -= 1
                            prevliteral = FindPrevLiteralPos(p)
                            If prevliteral < 0 Then
                                'if we can't find a prevliteral, we back up to position 1
                                prevedit = FindNextEditableFrom(0)
                                Exit Do
                            Else
                                prevedit = FindNextEditableFrom(prevliteral)
                                ' No editable position after that literal; treat it as the start
                                ' so the loop steps back again.
                                If prevedit < 0 Then
                                    prevedit = startingpos
                                End If
                            End If
                        Loop While prevedit = startingpos
                        CaretIndex = prevedit
                        AssociatedObject.SelectionLength = 0
                    Else
                        'just move backwards by one spot and make sure
                        'you're on an editable place
                        PositionAtPreviousEditable(False)
                    End If
                Case Key.Right
                    ' Shift+Right goes to the next literal, or the end when there is none, then on
                    ' to the next editable position.
                    If (Keyboard.Modifiers And ModifierKeys.Shift) = ModifierKeys.Shift Then
                        'select everything between the current point and the end 
                        'of the string.  Don't forget there were still enforcing
                        'the edit mask behavior here.
                        'move to the next literal, no matter whether we can input, and 
                        'make a selection between here and there

                        Dim nextliteral As Integer = FindNextLiteralPos(CaretIndex)

                        If nextliteral < 0 Then
                            nextliteral = AssociatedObject.Text.Length
                        End If
                        CaretIndex = nextliteral
                        AssociatedObject.SelectionLength = 0
                    End If
                    'just move forward by one spot and make sure
                    'you're on an editable place, if necessary
                    PositionAtNextEditable(True)
                Case Key.End
                    ' PositionAtPreviousEditable checks the position before the caret, so the
                    ' caret ends just after the last editable one.
                    CaretIndex = AssociatedObject.Text.Length
                    PositionAtPreviousEditable(False)
                Case Key.Back
                    'handle this similar to a single key character replacement
                    c = MaskCharacterDefault(LookupMask(CaretIndex))
                    pos = CaretIndex
                    ' The TextBox has already removed one character, so inserting the mask default
                    ' at the caret restores the length. e.g. mask "##/##", "12/34", backspace at 5
                    ' leaves "12/3" with the caret at 4, and this gives "12/30".
                    AssociatedObject.Text = AssociatedObject.Text.Substring(0, CaretIndex) _
                      + c + AssociatedObject.Text.Substring(CaretIndex)

                    CaretIndex = pos
                    PositionAtPreviousEditable(False)

                Case Key.Delete
                    'handle this similar to a single key character replacement.  How often and in what 
                    'use case is delete actually used?
                    c = MaskCharacterDefault(LookupMask(CaretIndex))
                    ' Same as backspace: the removed character is replaced by the mask default to
                    ' keep the length.
                    InsertCharacter(c)
                    MoveForward()
                    'Start at next editable point, but don't wrap off the end
                    PositionAtNextEditable(False)

                ' Up is ignored.
                Case Key.Up
                    Exit Select
            End Select

        End Sub


        ''' <summary>
        ''' Overwrite mode: an accepted character replaces the one at the caret and the length never
        ''' changes. If PositionAtNextEditable fails (an earlier group failed validation or there is
        ''' nowhere left to type), the keystroke is dropped, and KeyDown still marks it handled.
        ''' </summary>
        Private Sub ProcessInputKeystrokes(ByVal e As KeyEventArgs)
            'note that all the normal keys can be defined here
            'as they will be essentially replacing the characters in a fixed
            'length string
            'always start by making sure you aren't on a literal
            'this can happen if, for example, you move backwards to a space
            If Not PositionAtNextEditable(True) Then Return
            Dim startpos As Integer = CaretIndex
            'make sure the character matches the position.  We aren't going to move
            'characters around
            If isCharGoodAtPosition(KeyEventArgsExtensions.ToChar(e), startpos) Then
                CaretIndex = startpos
                ' Case rules apply only after the character has been accepted for the position.
                Dim newchr As Char = EnforceCaseConstraints(KeyEventArgsExtensions.ToChar(e), startpos)
                ReplaceCharacter(newchr)
                MoveForward()
                'Start at next editable point, wrap off the end if necessary
                PositionAtNextEditable(True)
            Else
                'if it isn't the correct character, we can do some pseudo-intelligent things
                Dim nextliteralpos As Integer = FindNextLiteralPos(startpos)
                ' A character that fits neither this position nor an upcoming literal is
                ' discarded.
                If nextliteralpos = -1 Then
                    'no more literals, block all other input whatsoever
                    Exit Sub
                End If

                Dim nextmask As String = LookupMask(nextliteralpos)

                ' An escaped literal such as "\:" is compared by the character after the
                ' backslash.
                If nextmask.Chars(0) = "\" Then nextmask = nextmask.Chars(1).ToString

                If nextmask.Chars(0) = KeyEventArgsExtensions.ToChar(e) Then
                    'this is a special case, and we will move the next character in, shift all the text to
                    'the right up to the cursor over one character, and insured formatting
                    'so...if mask is (##:##), and current text is (12:__), and you are at position (2)
                    'if you type a ":", we get (1:2_), with the caret at position (3)
                    'if you type a ":" again, we still get (1:2_).  If you hit ":" from position (1), you still
                    'do NOT get (1_:2_), because 1_ is invalid.
                    'use the mask to try to normalize the input.  Ask for every
                    'mask pattern being used in the mask between the old pos and the new
                    'pos and fill that mask character with the mask defined default character
                    Dim prevpos As Integer = FindPrevLiteralPos(startpos)
                    If prevpos < 0 Then prevpos = 0

                    Dim newtext As String = ""
                    ' Positions from prevpos up to oldendpos are filled with mask defaults; the
                    ' remaining ones up to the literal are read back from the current text.
                    Dim fieldstart As Integer = If(isPositionALiteral(prevpos), prevpos + 1, prevpos)
                    Dim oldendpos As Integer = nextliteralpos - (startpos - fieldstart)
                    For i As Integer = prevpos To nextliteralpos - 1
                        If i < oldendpos Then
                            newtext += MaskCharacterDefault(_maskarray(i))
                        Else
                            Dim chartotest As Char = (AssociatedObject.Text.Chars(fieldstart + (i - oldendpos)))
                            If Not isCharGoodAtPosition(chartotest, i) Then
                                Exit Sub
                            End If
                            newtext += chartotest
                        End If
                    Next
                    ' Text is only rewritten after every carried character has passed, so a
                    ' rejected one leaves the text untouched.
                    AssociatedObject.Text = AssociatedObject.Text.Substring(0, prevpos) + newtext + _
                      AssociatedObject.Text.Substring(nextliteralpos)
                    CaretIndex = prevpos + newtext.Length + 1
                End If
            End If
        End Sub


        ''' <summary>
        ''' Drops the character at the caret and puts chr in its place. Assigning Text moves the
        ''' caret, so it is saved and restored.
        ''' </summary>
        Private Sub ReplaceCharacter(ByVal chr As Char)
            Dim ending As String = ""
            If CaretIndex < AssociatedObject.Text.Length Then ending = AssociatedObject.Text.Substring(CaretIndex + 1)
            Dim x As Integer = CaretIndex
            AssociatedObject.Text = AssociatedObject.Text.Substring(0, CaretIndex) _
             + chr.ToString + ending
            CaretIndex = x
        End Sub

        ''' <summary>
        ''' Grows the text by one character; Delete uses it to restore the length after the TextBox
        ''' removed one.
        ''' </summary>
        Private Sub InsertCharacter(ByVal chr As Char)
            Dim ending As String = ""
            If CaretIndex < AssociatedObject.Text.Length Then ending = AssociatedObject.Text.Substring(CaretIndex)
            Dim x As Integer = CaretIndex
            AssociatedObject.Text = AssociatedObject.Text.Substring(0, CaretIndex) _
             + chr.ToString + ending
            CaretIndex = x
        End Sub

        ''' <summary>
        ''' "&gt;" and "^" force upper case, "&lt;" and "!" force lower case, and escaped forms
        ''' don't count. With MatchCaseToMask, a letter matching a mask letter in the other case
        ''' takes the mask's case. If the mask holds both cases, the upper-case check runs last and
        ''' wins.
        ''' </summary>
        Private Function EnforceCaseConstraints(ByVal newchar As Char, ByVal pos As Integer) As Char
            Dim mask As String = LookupMask(pos)
            ' Look up the mask for input position 
            If isWildcardInMask(">"c, mask) OrElse isWildcardInMask("^"c, mask) Then
                ' Force upper case in case of > or  ^ masks 
                newchar = Char.ToUpper(newchar)
            ElseIf isWildcardInMask("<"c, mask) OrElse isWildcardInMask("!"c, mask) Then
                ' Force low case if ! or < masks 
                newchar = Char.ToLower(newchar)
            ElseIf MatchCaseToMask AndAlso Not mask.Contains(newchar.ToString()) Then
                'if the case doesn't match, and it is a letter
                'check the case mapping for the mask, and auto-map it
                If mask.Contains(newchar.ToString().ToLower()) Then
                    'the mask contains a lower case, so make this lower case
                    newchar = Char.ToLower(newchar)
                End If
                If mask.Contains(newchar.ToString().ToUpper()) Then
                    'the mask contains an upper case, so make this upper case
                    newchar = Char.ToUpper(newchar)
                End If
            End If

            EnforceCaseConstraints = newchar


        End Function

#Region " Text and Position Utility Functions "

        ''' <summary>
        ''' Empty entry gives a space. A single wildcard gives "_" under UseUnderscore, otherwise
        ''' "0" for "#" and a space for the rest. A literal or escaped pair gives the character
        ''' itself, e.g. "\#" gives "#". A group gives "_", or else a space if it contains one, or
        ''' else its first character.
        ''' </summary>
        Private Function MaskCharacterDefault(ByVal s As String) As Char
            'the pad empty character determines how we pad the initial string.  Use
            'underscores, spaces, or the character we defined in the mask
            If s = String.Empty Then Return " "c

            If s.Length = 1 AndAlso _wildcards.IndexOf(s) <> -1 Then
                'this is a wildcard character, either using our defined padding or a space
                Return If(PadEmptyBehavior = PadEmptyCharacter.UseUnderscore, "_"c, If(s = "#", "0"c, " "c))
            ElseIf s.Length = 1 OrElse (s.Length = 2 AndAlso s.Chars(0) = "\"c) Then
                'just use the default character, removing the escape
                s = s.Replace("\", "")
                Return s.Chars(0)
            Else
                Return If(PadEmptyBehavior = PadEmptyCharacter.UseUnderscore, "_"c, _
                          (If(s.IndexOf(" ") <> -1, " "c, s.Chars(0))))
            End If
        End Function

        ''' <summary>
        ''' Returns index when every rule up to it passes. Otherwise it returns the start of the
        ''' first failing span and selects that span, so callers treat a return value different from
        ''' index as failure. A rule at position i is checked against the text from the previous
        ''' rule's position up to i.
        ''' </summary>
        Private Function ValidateThroughPos(ByVal index As Integer) As Integer
            'validates through the index sent in.  If the index sent is -1, it validates
            'the entire string.
            If _validatearray Is Nothing OrElse _validatearray.Count = 0 Then Return index
            If index > -1 Then
                ' Positions past the last rule, or with no rule of their own, are not checked.
                If _validatearray.Count <= index Then
                    'doesn't need validation, it has no length
                    Return index
                End If
                If _validatearray(index) Is Nothing Then
                    Return index
                End If
            End If

            If index = -1 Then index = AssociatedObject.Text.Length
            'keep track of the previous end of validation
            Dim lastvalidated As Integer = 0
            ' Clamped so a larger index checks every rule.
            Dim stopposition As Integer = If(index >= _validatearray.Count, _validatearray.Count - 1, index)
            For i As Integer = 0 To stopposition
                If Not _validatearray(i) Is Nothing Then
                    If _validatearray(i) = ".novalidation" Then
                        lastvalidated = i
                        Continue For
                    End If

                    Dim validationstring As String = AdaptValidation(_validatearray(i))
                    'do the validation from the last validated position to this position
                    Dim validatestring As String = AssociatedObject.Text.Substring(lastvalidated, i - lastvalidated)
                    Dim rex As New Regex(validationstring, RegexOptions.IgnoreCase)
                    ' IsMatch finds a match anywhere in the span unless the pattern anchors
                    ' itself, and case is ignored.
                    If Not rex.IsMatch(validatestring) Then
                        'select the problem area
                        CaretIndex = lastvalidated
                        AssociatedObject.[Select](lastvalidated, i - lastvalidated)
                        Return lastvalidated
                    End If

                    lastvalidated = i
                End If
            Next
            Return index
        End Function

        ''' <summary>
        ''' "#" becomes \d, while an escaped \# survives via a placeholder, e.g. "##\#" becomes
        ''' "\d\d\#".
        ''' </summary>
        Private Function AdaptValidation(ByVal re As String) As String
            Dim rc As String = re
            'remember escaped # literals from masks...   They look like \#
            'by wrapping them in an arbitrary character for a second
            rc = rc.Replace("\#", "»").Replace("#", "\d").Replace("»", "\#")
            Return rc
        End Function

#End Region

#Region " Mask and Position Utility Functions "
        ''' <summary>
        ''' Both lists are rebuilt from scratch. Text outside brackets becomes one entry per
        ''' character. Each outermost [...] becomes a single entry, or only a validation rule when
        ''' it starts with "*". Nested brackets stay inside the group; a stray "]" clamps depth at
        ''' 0. Text after an unclosed "[" is parsed as plain characters.
        ''' </summary>
        Private Sub ParseMask(ByVal mask As String)
            ' Parses the mask into an array - each element in the array 
            ' contains one "letter" of the mask. The "letters" may be
            ' several characters long to allow for literals e.g "\\" or "\D" 
            ' dynamic masks showing up as a single letter from the braces 
            ' e.g. {3}D parses: DDD 

            _validatearray = New List(Of String)()
            _maskarray = New List(Of String)()

            ' Replace escaped braces with special characters 
            ' so they don't confuse the parser later on. 
            mask = mask.Replace("\[", "«").Replace("\]", "»")

            ' Preparse to enable use unescaped verbatim text in masks e.g. 
            ' creditcard: ____-____-____-____ 
            Dim depth As Integer = 0
            Dim startcon As Integer = 0
            For i As Integer = 0 To mask.Length - 1
                ' Everything since the last outermost bracket boundary.
                Dim prevtext As String = mask.Substring(startcon, i - startcon)
                Select Case mask.Chars(i)
                    Case "["c
                        depth += 1
                        If depth = 1 Then
                            ProcessConsecutive(prevtext.Replace("«", "[").Replace("»", "]"))
                            startcon = i + 1
                        End If
                    Case "]"c
                        depth -= 1
                        If depth = 0 Then
                            ' The closing square brace should process the validation within
                            Dim processtext As String = ProcessGroup(prevtext.Replace("«", "[").Replace("»", "]"))
                            ' An empty result, as returned for a "*" group, adds no text position.
                            If processtext <> "" Then _maskarray.Add(processtext)
                            startcon = i + 1
                        End If
                        If depth < 0 Then depth = 0
                End Select
            Next

            ' Process the remainder of string text outside of any braces 
            If startcon < mask.Length Then
                ProcessConsecutive(mask.Substring(startcon, mask.Length - startcon).Replace("«", "[").Replace("»", "]"))
            End If
        End Sub

        ''' <summary>
        ''' Pads with Nothing so neededposition is a valid index. The same list is changed and
        ''' returned.
        ''' </summary>
        Private Function ExpandListIfNeeded(ByVal list As List(Of String), ByVal neededposition As Integer) As List(Of String)
            For i As Integer = list.Count To neededposition
                list.Add(Nothing)
            Next
            ExpandListIfNeeded = list
        End Function

        ''' <summary>
        ''' A "*" group stores its regex at the index the next entry will take, so it checks the
        ''' text from the previous rule up to that position. Otherwise unescaped "-" is removed,
        ''' e.g. "a-c" becomes "ac", and "\-" is kept escaped.
        ''' </summary>
        Private Function ProcessGroup(ByVal val As String) As String
            If val.Chars(0) = "*"c Then
                ' Enabling validation as a whole group, e.g. [*\d{32.32.32}] 
                ' will not validate "32" for each of the 3 numbers but will 
                ' wait until the entire group is filled before validating 
                'In Fact, set the associated validate array with the regex and add a nothing
                'entry in the actual mask array
                Dim index = _maskarray.Count
                _validatearray = ExpandListIfNeeded(_validatearray, index)
                _validatearray(index) = val.Substring(1, val.Length - 1)
                Return ""
            Else
                'need to do special processing for escaped \-
                val = val.Replace("\-", "«")
                Dim pos As Integer = val.IndexOf("-")

                If pos >= 0 Then
                    Dim valuestring As String = ""
                    val = val.Replace("-", valuestring)
                End If
                ' Get back to normal raw text by replacing escaped - to just - 
                ProcessGroup = val.Replace("«", "\-")

            End If
        End Function 'ProcessGroup

        ''' <summary>
        ''' "\x" is one entry. "*" puts a ".novalidation" boundary on the next position. "{n}"
        ''' repeats the previous entry until it appears n times, e.g. "#{3}" gives three "#". The
        ''' braces must hold an integer and follow an entry; n of 0 or 1 adds nothing.
        ''' </summary>
        Private Sub ProcessConsecutive(ByVal curitem As String)
            Dim tmpclass As String
            Dim i As Integer = 0

            While i < curitem.Length
                tmpclass = curitem.Chars(i).ToString()
                If tmpclass = "\" Then
                    ' If the current char is a \ - add it and the next character!
                    ' (Skip to the next, otherwise it'll get added again later) 
                    tmpclass = curitem.Substring(i, 2)
                    i += 1
                End If
                If tmpclass = "*" Then
                    Dim lastindex = _maskarray.Count
                    _validatearray = ExpandListIfNeeded(_validatearray, lastindex)
                    _validatearray(lastindex) = ".novalidation"
                ElseIf tmpclass = "{" Then
                    ' We found a {, so look for }, then replace whatever previous array item we 
                    ' added with a duplicated arraym in length, with the length of the range found
                    ' in the {}
                    Dim tempi As Integer = curitem.IndexOf("}"c, i)
                    If tempi = -1 Then
                        ' If we didn't find an ending }, just add { and continue on as normal
                        _maskarray.Add(tmpclass)
                    Else
                        Dim tmpstring As String = curitem.Substring(i + 1, tempi - (i + 1))
                        Dim tmpcount As Integer = Integer.Parse(tmpstring)
                        Dim tmpprevious As String = _maskarray(_maskarray.Count - 1)
                        Dim j As Integer = 1

                        While j <= tmpcount - 1
                            _maskarray.Add(tmpprevious)
                            j += 1
                        End While
                        i = tempi
                    End If
                Else
                    _maskarray.Add(tmpclass)
                End If
                i += 1
            End While
        End Sub

        ''' <summary>
        ''' An out-of-range position gives "", which callers treat as no position at all.
        ''' </summary>
        Private Function LookupMask(ByVal pos As Integer) As String
            'map the position to the matching location in the mask array
            'return blank if you can't do this
            If pos < 0 Then Return ""
            If _maskarray Is Nothing Then Return ""
            If _maskarray.Count <= pos Then Return ""
            Return _maskarray(pos)
        End Function

        ''' <summary>
        ''' Returns -1 when pos is outside the mask or no editable position remains before the end
        ''' of the text.
        ''' </summary>
        Private Function FindNextEditableFrom(ByVal pos As Integer) As Integer
            'finds the next position in the raw text from the posn passed in
            'that is editable, and returns a -1 if there is no next editable
            'based on checking the edit mask
            'only returns invalid if it goes past the end, shouldn't happen
            'although could happen if a bad position is passed in
            Dim mask As String = LookupMask(pos)
            If mask = "" Then Return -1
            While Not DoesMaskAllowInput(mask)
                pos += 1
                'if we are past the end of the absolute text
                'then return -1
                If Not AssociatedObject.Text.Length > pos Then Return -1
                mask = LookupMask(pos)
            End While
            Return pos
        End Function

        Private Function FindPrevLiteralPos(ByVal pos As Integer) As Integer
            'return the previous literal position previous to the passed-in pos
            For i As Integer = pos To 1 Step -1
                If isPositionALiteral(i) Then Return i
            Next
            Return -1
        End Function

        Private Function FindNextLiteralPos(ByVal pos As Integer) As Integer
            'return the next literal position from the passed-in pos
            For i As Integer = pos To AssociatedObject.Text.Length - 1
                If isPositionALiteral(i) Then Return i
            Next
            Return -1
        End Function

        ''' <summary>
        ''' Only the first character decides, so "\#" is a literal, while a group starting with a
        ''' wildcard is not. Positions outside the mask are not literals.
        ''' </summary>
        Private Function isPositionALiteral(ByVal pos As Integer) As Boolean
            'find out if the character you queried on is a literal.  Note that the
            'methods that use this will have to verify separately if the literal
            'has an escape in front of it or not.
            Dim mask As String = LookupMask(pos)
            If mask = String.Empty Then Return False
            If _wildcards.IndexOf(mask.Chars(0)) > -1 Then Return False
            Return True

        End Function

        ''' <summary>
        ''' Unlike isWildcardInMask, an escaped "&gt;" or "^" also counts here.
        ''' </summary>
        Private Function IsPositionForcedUppercase(ByVal pos As Integer) As Boolean
            Dim mask As String = LookupMask(pos)
            For x As Integer = 0 To mask.Length - 1
                Select Case mask.Chars(x)
                    Case ">"c, "^"c
                        Return True
                End Select
            Next
            Return False
        End Function

        Private Function IsPositionForcedLowercase(ByVal pos As Integer) As Boolean
            Dim mask As String = LookupMask(pos)
            For x As Integer = 0 To mask.Length - 1
                Select Case mask.Chars(x)
                    Case "<"c, "!"c
                        Return True
                End Select
            Next
            Return False
        End Function

        Private Function isWildcardInMask(ByVal wildcard As Char, ByVal mask As String) As Boolean

            'strip out any escaped wildcards
            mask = mask.Replace("\" & wildcard, "")
            Return mask.Contains(wildcard.ToString)

        End Function

        ''' <summary>
        ''' Accepts when any character of the entry admits chr. "#" allows only ASCII 0-9, while
        ''' letters use Char.IsLetter. Literals compare without case, and positions outside the mask
        ''' accept nothing.
        ''' </summary>
        Private Function isCharGoodAtPosition(ByVal chr As Char, ByVal pos As Integer) As Boolean

            Dim mask As String = LookupMask(pos)
            Dim charokay As Boolean = False
            For x As Integer = 0 To mask.Length - 1
                Dim wc As Char = mask.Chars(x)
                Select Case wc
                    Case "#"c
                        'numerals
                        If "0123456789".IndexOf(chr) > -1 Then charokay = True
                    Case "&"c, ">"c, "<"c
                        'letters
                        If Char.IsLetter(chr) Then
                            charokay = True
                        End If
                    Case "@"c, "^"c, "!"c
                        'letters and numerals
                        If Char.IsLetter(chr) OrElse "0123456789".IndexOf(chr) > -1 Then charokay = True
                    Case "_"c
                        'anything goes
                        charokay = True
                    Case Else
                        If wc = "\"c Then
                            ' An escaped character is matched literally, so "\#" accepts only "#".
                            x += 1
                            wc = mask.Chars(x)
                        End If
                        If Char.ToLower(wc) = Char.ToLower(chr) Then
                            charokay = True
                        End If
                End Select

                If charokay = True Then Exit For
            Next
            Return charokay
        End Function

        Private Function DoesMaskAllowInput(ByVal mask As String) As Boolean
            'because masks are written assuming all non-variable 
            'masked elements are literals, we want to be smart about where we jump to
            'i.e. jumping to a date field should jump straight into the day, skipping
            'over any constant divider literals like "/" in a d/d/dddd statement

            If mask Is Nothing OrElse mask = String.Empty Then Return False

            ' Groups (longer than 2) are editable, escaped pairs are not, other two-character
            ' entries are, and a single character only if it is a wildcard. e.g. "\/" is a literal
            ' and "ac" is editable.
            If mask.Length > 2 Then Return True
            Dim c As Char = mask.Chars(0)
            'if this is an escaped sequence, it's a 2-length string
            If c = "\"c Then
                Return False
            End If
            If mask.Length = 2 Then Return True
            If _wildcards.Contains(c.ToString) Then
                Return True
            End If

            Return False
        End Function

#End Region

#Region " Caret Movement "
        ''' <summary>
        ''' Caret and length after the last handled event; SelectionChanged compares against them to
        ''' infer which key was pressed.
        ''' </summary>
        Private _LastPosition As Integer = 0
        Private _LastLength As Integer = 0

        ''' <summary>
        ''' Returns False, leaving the caret where validation put it, when validation fails. It also
        ''' returns False when the caret runs off the end of the text or the mask.
        ''' </summary>
        Private Function PositionAtNextEditable(ByVal validate As Boolean) As Boolean
            Dim currentpos As Integer = CaretIndex
            If validate AndAlso ValidateThroughPos(currentpos) <> currentpos Then
                Return False 'failed to validate through this point
            End If

            Dim mask As String = LookupMask(currentpos)
            If mask = "" Then Return False

            While Not DoesMaskAllowInput(mask)
                'if we can't move forward, exit (shouldn't be able to happen...)
                If Not MoveForward() Then Return False
                'validate at the border between pieces of data (mainly for terminating
                'data points, not necessary to validate within them
                If validate AndAlso CaretIndex = AssociatedObject.Text.Length Then
                    ' Reaching the end of the text validates every rule; the result is not used
                    ' here.
                    ValidateThroughPos(CaretIndex)
                End If
                currentpos = CaretIndex
                mask = LookupMask(currentpos)
            End While
            Return True
        End Function

        ''' <summary>
        ''' Checks the position before the caret. e.g. "__/__" with the caret at 3 sees "/" at 2,
        ''' steps back to 2, sees an editable 1 and stops.
        ''' </summary>
        Private Function PositionAtPreviousEditable(ByVal validate As Boolean) As Boolean
            'moving backwards is actually much easier than moving forwards
            Dim currentpos As Integer = CaretIndex - 1
            If validate AndAlso ValidateThroughPos(currentpos) <> currentpos Then
                Return False 'failed to validate through this point
            End If

            Dim mask As String = LookupMask(currentpos)
            If mask = "" Then Return False

            While Not DoesMaskAllowInput(mask)
                'if we can't move backward, exit (shouldn't be able to happen...)
                If Not MoveBackward() Then Return False
                currentpos = CaretIndex - 1
                mask = LookupMask(currentpos)
            End While
            Return True
        End Function

        Private Function MoveBackward() As Boolean
            If CaretIndex = 0 Then
                Return False
            End If
            CaretIndex -= 1
            Return True
        End Function

        Private Function MoveForward() As Boolean
            'real textbox selects the text if you arrow past the edge of it
            'so do this over arrowing and add text if you aren't yet at the 
            'length of the mask, otherwise just move forward
            If CaretIndex = AssociatedObject.Text.Length Then
                Return False
            End If
            CaretIndex += 1
            Return True
        End Function
#End Region

#End Region

    End Class
End Namespace
