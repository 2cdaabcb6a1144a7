Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input

''' <summary>
''' Attached behavior that allows only the keys listed in InputPattern, given as single characters
''' separated by commas or as a range such as "A-F".
''' </summary>
Public NotInheritable Class AllowableCharTextBoxBehavior

    Public Shared ReadOnly InputPatternProperty _
        As DependencyProperty =
            DependencyProperty.RegisterAttached("InputPattern",
                                                GetType(String),
                                                GetType(AllowableCharTextBoxBehavior),
                                                New UIPropertyMetadata("", AddressOf OnEnabledStateChanged))

    ''' <summary>
    ''' Shared by every TextBox using this behavior; it holds the TextBox whose InputPattern last
    ''' changed, or that last took a key press.
    ''' </summary>
    Private Shared _TextBoxDP As DependencyObject

    ''' <summary>
    ''' Shared key table, filled again from one TextBox's pattern on each key press. Its keys are
    ''' compared directly against CInt(e.Key) in OnKeyDown.
    ''' </summary>
    Private Shared _Dictionary As New Dictionary(Of Integer, Boolean)

    Public Shared Function GetInputPattern(ByVal source As DependencyObject) As String
        Return CType(source.GetValue(InputPatternProperty), String)
    End Function

    Public Shared Sub SetInputPattern(ByVal source As DependencyObject, ByVal value As String)
        source.SetValue(InputPatternProperty, value)
    End Sub

    Private Shared Sub OnEnabledStateChanged(ByVal sender As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)

        Dim target As TextBoxBase = TryCast(sender, TextBoxBase)
        _TextBoxDP = target
        If target Is Nothing Then
            Return
        End If

        ' Remove, then add the PreviewKeyDown event handler so that multiple events are not possible.
        target.RemoveHandler(Control.PreviewKeyDownEvent, New KeyEventHandler(AddressOf OnKeyDown))

        ' Any non-null pattern enables the handler, including the default empty string.
        Dim isEnabled As Boolean = e.NewValue IsNot Nothing

        If isEnabled Then
            target.AddHandler(Control.PreviewKeyDownEvent, New KeyEventHandler(AddressOf OnKeyDown))
        End If

    End Sub

    ''' <summary>
    ''' Reads the pattern in upper case, so "a-f" and "A-F" give the same keys.
    ''' </summary>
    Public Shared Function ProcessInputPattern() As Dictionary(Of Integer, Boolean)

        _Dictionary.Clear()
        Dim InputPattern As String = GetInputPattern(_TextBoxDP).ToUpper
        Dim inputpatterncount As Integer = InputPattern.Length

        Dim inputchars As Char() = InputPattern.ToCharArray()

        ' With no "-", every character except commas is added individually.
        If Not InputPattern.Any(Function(ch) Object.Equals("-"c, ch)) Then
            _Dictionary = CommaDelimittedDictionary(InputPattern.ToCharArray)
        Else
            ' With a "-" and no comma, each "-" adds the range from the character before it to the
            ' character after it.
            If Not InputPattern.Any(Function(ch) Object.Equals(","c, ch)) Then
                Dim Count As Integer = 0
                While Count <= inputpatterncount - 1
                    If Object.Equals("-"c, inputchars(Count)) Then
                        _Dictionary = InitializeDictionary(inputchars(Count - 1), inputchars(Count + 1))
                    End If
                    Count += 1
                End While
            Else
                ' With both, only the first range is expanded. Its three characters are then
                ' removed, and the rest is read as a comma list.
                Dim Position As Integer
                Position = Array.FindIndex(inputchars, Function(ch) Object.Equals("-"c, ch))
                InitializeDictionary(inputchars(Position - 1), inputchars(Position + 1))
                CommaDelimittedDictionary(InputPattern.Remove(Position - 1, 3).ToCharArray)
            End If
        End If
        Return _Dictionary

    End Function

    ''' <summary>
    ''' Each character is stored as the Key of its virtual-key code. Example: "A" (65) becomes key 44, "0" key 34. Duplicates are
    ''' skipped.
    ''' </summary>
    Public Shared Function CommaDelimittedDictionary(ByVal chararray As Char()) As Dictionary(Of Integer, Boolean)

        For Each inputchar As Char In chararray
            If Not Object.Equals(","c, inputchar) Then
                If Not _Dictionary.ContainsKey(CInt(KeyInterop.KeyFromVirtualKey(AscW(inputchar)))) Then
                    _Dictionary.Add(CInt(KeyInterop.KeyFromVirtualKey(AscW(inputchar))), True)
                End If
            End If
        Next
        Return _Dictionary
    End Function

    ''' <summary>
    ''' Adds every key from before to after inclusive, mapped the same way. If before is
    ''' greater than after, nothing is added.
    ''' </summary>
    Public Shared Function InitializeDictionary(ByVal before As Char, ByVal after As Char) As Dictionary(Of Integer, Boolean)

        Dim FirstPosition As Integer = CInt(KeyInterop.KeyFromVirtualKey(AscW(before)))

        Dim LastPosition As Integer = CInt(KeyInterop.KeyFromVirtualKey(AscW(after)))

        For Count As Integer = FirstPosition To LastPosition
            If Not _Dictionary.ContainsKey(Count) Then
                _Dictionary.Add(Count, True)
            End If
        Next
        Return _Dictionary
    End Function

    Private Shared Sub OnKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        '  NORMAL CHARACTER entry is allowed on the keyboard
        Dim inputpatternconverter As New KeyConverter

        ' The pattern of the TextBox that took the key is processed again on every key press.
        _TextBoxDP = TryCast(sender, DependencyObject)
        Dim _Dictionary1 As Dictionary(Of Integer, Boolean) = ProcessInputPattern()

        If _Dictionary1.ContainsKey(CInt(e.Key)) Then
            Return
        Else
            ' Prevent default behavior.
            e.Handled = True
        End If
    End Sub
End Class
