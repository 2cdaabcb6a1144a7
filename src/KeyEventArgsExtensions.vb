' Turns a WPF key event into the character it types, using a per-layout table of Win32 virtual-key
' codes. On the first ToChar call, the shared _shiftmaps dictionary is filled with one
' LayoutTranslateMethod per layout, which pairs a code-to-character map with the function that
' reads it. ToChar then calls the function stored for _activelayout. The US function reads the
' live Shift and Caps Lock state from the global Keyboard, then picks either the plain or the
' shifted character for the key.
Imports System.Windows.Input

Public Class KeyEventArgsExtensions
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Each value used with SetActiveKeyboardLayout needs an entry in _shiftmaps, because ToChar
    ''' indexes that dictionary directly and a missing layout throws KeyNotFoundException.
    ''' </summary>
    Public Enum KeyboardLayout
        US
    End Enum

    'i would implement something like the KeyConverter to generate keycode$m_shiftedOemKeys to string(keycode),
    'but i have gave up and use the string from e.text :)
    Private Structure CharShiftChar
        ''' <summary>
        ''' Used when no shift applies; ShiftCharacter is used when Shift is down, or for letters
        ''' when Caps Lock flips that state.
        ''' </summary>
        Public Character As Char
        Public ShiftCharacter As Char
        Public Sub New(ByVal characterValue As Char, ByVal shiftCharacterValue As Char)
            Me.Character = characterValue
            Me.ShiftCharacter = shiftCharacterValue
        End Sub
    End Structure
    ''' <summary>
    ''' Binds a layout's key table to the translation function so ToChar can dispatch through one
    ''' lookup.
    ''' </summary>
    Private Structure LayoutTranslateMethod
        Public KeyCodeMap As System.Collections.Generic.Dictionary(Of Integer, CharShiftChar)
        Public Method As ToCharPointer
        Public Sub New(ByVal keyCodeMapValue As System.Collections.Generic.Dictionary(Of Integer, CharShiftChar), ByVal methodValue As ToCharPointer)
            Me.KeyCodeMap = keyCodeMapValue
            Me.Method = methodValue

        End Sub

    End Structure
    ''' <summary>
    ''' Signature shared by every layout's translation function, so _shiftmaps can store them
    ''' uniformly.
    ''' </summary>
    Private Delegate Function ToCharPointer(ByVal e As KeyEventArgs) As Char

    ''' <summary>
    ''' Shared by all callers and filled once; _initlayouts treats any nonzero Count as already
    ''' built.
    ''' </summary>
    Private Shared _shiftmaps As New System.Collections.Generic.Dictionary(Of KeyboardLayout, LayoutTranslateMethod)
    Private Shared _activelayout As KeyboardLayout = KeyboardLayout.US

    ''' <summary>
    ''' The Count guard makes repeat calls no-ops, so ToChar may call this on every use.
    ''' </summary>
    Private Shared Sub _initlayouts()
        If _shiftmaps.Count > 0 Then Return
        _initUSLayout()
    End Sub

    Private Shared Sub _initUSLayout()

        Dim tmpmap As Dictionary(Of Integer, CharShiftChar) = New System.Collections.Generic.Dictionary(Of Integer, CharShiftChar)

        ' Keys are virtual-key codes as returned by KeyInterop.VirtualKeyFromKey; for example,
        ' code 49 gives '1' plain and '!' shifted.
        tmpmap(32) = New CharShiftChar(" "c, " "c) 'space
        tmpmap(48) = New CharShiftChar("0"c, ")"c)
        tmpmap(49) = New CharShiftChar("1"c, "!"c)
        tmpmap(50) = New CharShiftChar("2"c, "@"c)
        tmpmap(51) = New CharShiftChar("3"c, "#"c)
        tmpmap(52) = New CharShiftChar("4"c, "$"c)
        tmpmap(53) = New CharShiftChar("5"c, "%"c)
        tmpmap(54) = New CharShiftChar("6"c, "^"c)
        tmpmap(55) = New CharShiftChar("7"c, "&"c)
        tmpmap(56) = New CharShiftChar("8"c, "*"c)
        tmpmap(57) = New CharShiftChar("9"c, "("c)
        tmpmap(65) = New CharShiftChar("a"c, "A"c)
        tmpmap(66) = New CharShiftChar("b"c, "B"c)
        tmpmap(67) = New CharShiftChar("c"c, "C"c)
        tmpmap(68) = New CharShiftChar("d"c, "D"c)
        tmpmap(69) = New CharShiftChar("e"c, "E"c)
        tmpmap(70) = New CharShiftChar("f"c, "F"c)
        tmpmap(71) = New CharShiftChar("g"c, "G"c)
        tmpmap(72) = New CharShiftChar("h"c, "H"c)
        tmpmap(73) = New CharShiftChar("i"c, "I"c)
        tmpmap(74) = New CharShiftChar("j"c, "J"c)
        tmpmap(75) = New CharShiftChar("k"c, "K"c)
        tmpmap(76) = New CharShiftChar("l"c, "L"c)
        tmpmap(77) = New CharShiftChar("m"c, "M"c)
        tmpmap(78) = New CharShiftChar("n"c, "N"c)
        tmpmap(79) = New CharShiftChar("o"c, "O"c)
        tmpmap(80) = New CharShiftChar("p"c, "P"c)
        tmpmap(81) = New CharShiftChar("q"c, "Q"c)
        tmpmap(82) = New CharShiftChar("r"c, "R"c)
        tmpmap(83) = New CharShiftChar("s"c, "S"c)
        tmpmap(84) = New CharShiftChar("t"c, "T"c)
        tmpmap(85) = New CharShiftChar("u"c, "U"c)
        tmpmap(86) = New CharShiftChar("v"c, "V"c)
        tmpmap(87) = New CharShiftChar("w"c, "W"c)
        tmpmap(88) = New CharShiftChar("x"c, "X"c)
        tmpmap(89) = New CharShiftChar("y"c, "Y"c)
        tmpmap(90) = New CharShiftChar("z"c, "Z"c)
        ' Numpad codes 96 to 111 map to the same character in both slots, so Shift never changes
        ' what they produce.
        tmpmap(96) = New CharShiftChar("0"c, "0"c) 'numpad 0
        tmpmap(97) = New CharShiftChar("1"c, "1"c) 'numpad 1
        tmpmap(98) = New CharShiftChar("2"c, "2"c) 'numpad 2
        tmpmap(99) = New CharShiftChar("3"c, "3"c) 'numpad 3
        tmpmap(100) = New CharShiftChar("4"c, "4"c) 'numpad 4
        tmpmap(101) = New CharShiftChar("5"c, "5"c) 'numpad 5
        tmpmap(102) = New CharShiftChar("6"c, "6"c) 'numpad 6
        tmpmap(103) = New CharShiftChar("7"c, "7"c) 'numpad 7
        tmpmap(104) = New CharShiftChar("8"c, "8"c) 'numpad 8
        tmpmap(105) = New CharShiftChar("9"c, "9"c) 'numpad 9
        tmpmap(106) = New CharShiftChar("*"c, "*"c)
        tmpmap(107) = New CharShiftChar("+"c, "+"c) '+
        tmpmap(109) = New CharShiftChar("-"c, "-"c) '-
        tmpmap(110) = New CharShiftChar("."c, "."c)
        tmpmap(111) = New CharShiftChar("/"c, "/"c)

        ' Codes 186 to 222 are the punctuation keys, whose shifted symbol differs from the plain
        ' one.
        tmpmap(186) = New CharShiftChar(";"c, ":"c) '; :
        tmpmap(188) = New CharShiftChar(","c, "<"c)
        tmpmap(189) = New CharShiftChar("-"c, "_"c) '- _
        tmpmap(190) = New CharShiftChar("."c, ">"c)
        tmpmap(191) = New CharShiftChar("/"c, "?"c)

        tmpmap(192) = New CharShiftChar("`"c, "~"c)
        tmpmap(187) = New CharShiftChar("="c, "+"c) 'equal sign +
        tmpmap(219) = New CharShiftChar("["c, "{"c)
        tmpmap(220) = New CharShiftChar("\"c, "|"c)
        tmpmap(221) = New CharShiftChar("]"c, "}"c)
        tmpmap(222) = New CharShiftChar("'"c, """"c)

        ' Registers the table and its reader together under US; ToChar finds both through this
        ' single entry.
        _shiftmaps(KeyboardLayout.US) = New LayoutTranslateMethod(tmpmap, AddressOf ToCharUSLayout)
    End Sub


    Public Shared Sub SetActiveKeyboardLayout(ByVal layout As KeyboardLayout)
        _activelayout = layout
    End Sub
    Public Shared Function GetActiveKeyboardLayout() As KeyboardLayout
        Return _activelayout
    End Function

    'good to know
    '65 to 90 alpha characters(ABC...Z)
    '48 to 57 numeric keys (0 to 9)
    Public Shared Function ToChar(ByVal e As KeyEventArgs) As Char
        ' Builds the tables lazily on first use, so no setup call is needed before ToChar.
        If _shiftmaps.Count = 0 Then _initlayouts()
        Return _shiftmaps(_activelayout).Method(e)
    End Function

    ''' <summary>
    ''' Looks the key up in the active layout's table and picks the plain or shifted character.
    ''' </summary>
    Private Shared Function ToCharUSLayout(ByVal e As KeyEventArgs) As Char
        Dim _shiftedOemKeys As Dictionary(Of Integer, CharShiftChar) = _shiftmaps(_activelayout).KeyCodeMap

        Dim virtualkey As Integer = KeyInterop.VirtualKeyFromKey(e.Key)
        ' Shift comes from the global Keyboard at call time, not from e, so the result follows the
        ' modifier state when this runs.
        Dim shift As Boolean = (Keyboard.Modifiers And ModifierKeys.Shift) = ModifierKeys.Shift 'shift is down
        ' Fallback for unmapped keys: the character whose code equals the virtual key, e.g. Enter
        ' (13) yields ChrW(13), a carriage return.
        Dim result As Char = ChrW(virtualkey)

        If _shiftedOemKeys.ContainsKey(virtualkey) Then
            ' Caps Lock inverts Shift only for letters; with Caps Lock on and Shift held, code 65
            ' yields 'a', while code 49 still yields '!'.
            If Char.IsLetter(_shiftedOemKeys(virtualkey).Character) Then
                If Keyboard.IsKeyToggled(Key.CapsLock) Then
                    shift = Not shift 'if key toggled/locked swap shift character
                End If
            End If
            If shift Then
                result = _shiftedOemKeys(virtualkey).ShiftCharacter
            Else
                result = _shiftedOemKeys(virtualkey).Character
            End If
        End If
        Return result

    End Function

End Class
