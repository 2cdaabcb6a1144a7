' Tracks the keys currently held down and keeps a parallel list of the modifier flags those keys
' represent. Add and Remove update both lists together; left and right variants, such as LeftCtrl
' and RightCtrl, collapse to a single ModifierKeys entry. CheckModifiers compares the held
' modifiers, as an unordered set, with either a list or a comma-separated string such as "Control,
' Shift". ToString renders the held keys as a combination like "Control+A".
Imports System.Text
Imports System.Windows
Imports System.Windows.Input
Imports Tormevo.Framework

Public Class KeysDownListHelper

    Private m_KeysDown As System.Collections.Generic.List(Of System.Windows.Input.Key)
    Private m_ModifiersDown As System.Collections.Generic.List(Of System.Windows.Input.ModifierKeys)

    Public Sub New()
        m_KeysDown = New System.Collections.Generic.List(Of System.Windows.Input.Key)
        m_ModifiersDown = New System.Collections.Generic.List(Of System.Windows.Input.ModifierKeys)
    End Sub

    ''' <summary>
    ''' True only when at least one modifier is held and the key count does not exceed the modifier
    ''' count; LeftCtrl plus RightCtrl gives 2 keys but 1 modifier, so it returns False.
    ''' </summary>
    Public ReadOnly Property IsModifierOnlyList() As Boolean
        Get
            If m_KeysDown.Count > m_ModifiersDown.Count Or m_ModifiersDown.Count = 0 Then
                Return False
            End If
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Returns the live list itself, so callers that change it alter this helper's state without
    ''' updating ModifiersDown.
    ''' </summary>
    Public ReadOnly Property KeysDown() As System.Collections.Generic.List(Of System.Windows.Input.Key)
        Get
            Return m_KeysDown
        End Get
    End Property

    'readonly modifier list from first to last
    Public ReadOnly Property ModifiersDown() As System.Collections.Generic.List(Of System.Windows.Input.ModifierKeys)
        Get
            Return m_ModifiersDown
        End Get
    End Property

    Public Sub Clear()
        m_ModifiersDown.Clear()
        m_KeysDown.Clear()
    End Sub

    'internally filters modifiers into modifier list
    Public Function Add(ByVal value As System.Windows.Input.Key) As Boolean
        ' A modifier is derived only when the key was newly added, so repeated key-down events do
        ' not touch the modifier list.
        If m_KeysDown.AddUnique(value) Then
            AddModifier(value)
            Return True
        End If
        Return False
    End Function

    Public Sub Remove(ByVal value As System.Windows.Input.Key)
        m_KeysDown.Remove(value)
        ' A non-modifier key converts to None, which is never stored, so that Remove does nothing;
        ' releasing LeftShift removes Shift even if RightShift is still held.
        m_ModifiersDown.Remove(ConvertKeyToModifierKey(value))
    End Sub

    Public Overrides Function ToString() As String
        Dim sb As New StringBuilder
        ' For LeftCtrl then A this builds "Control+A+", and the Trim drops the trailing separator.
        For Each itm In KeysDown
            sb.Append(ConvertKeyToStringWithUniqueModifiers(itm))
            sb.Append("+")
        Next
        Return sb.ToString.Trim("+"c)
    End Function

    Public Shared Function ConvertModifierStringModifierKeys(ByVal Value As String) As System.Collections.Generic.List(Of System.Windows.Input.ModifierKeys)
        Dim tmp As New System.Collections.Generic.List(Of System.Windows.Input.ModifierKeys)
        ' "Control, Shift, Foo, Control" yields [Control, Shift], because unknown names become
        ' None and are skipped and AddUnique drops repeats.
        Dim tmparr As String() = Value.Split(",")
        For Each itm In tmparr
            Dim tmpmodifier = ConvertModifierStringModifierKey(itm)
            If tmpmodifier = Input.ModifierKeys.None Then
                Continue For
            End If
            tmp.AddUnique(tmpmodifier)
        Next
        Return tmp
    End Function

    Public Shared Function ConvertModifierStringModifierKey(ByVal Value As String) As System.Windows.Input.ModifierKeys
        ' Matching is case-sensitive after trimming, so "control" maps to None.
        Select Case Value.Trim
            Case "Control"
                Return Input.ModifierKeys.Control
            Case "Shift"
                Return Input.ModifierKeys.Shift
            Case "Alt"
                Return Input.ModifierKeys.Alt
            Case "Windows"
                Return Input.ModifierKeys.Windows
            Case Else
                Return Input.ModifierKeys.None
        End Select
    End Function

    Public Shared Function ConvertKeyToModifierKey(ByVal Value As System.Windows.Input.Key) As System.Windows.Input.ModifierKeys
        Select Case Value
            Case Input.Key.LeftCtrl, Input.Key.RightCtrl
                Return Input.ModifierKeys.Control
            Case Input.Key.LeftShift, Input.Key.RightShift
                Return Input.ModifierKeys.Shift
            Case Input.Key.LeftAlt, Input.Key.RightAlt
                Return Input.ModifierKeys.Alt
            Case Input.Key.LWin, Input.Key.RWin
                Return Input.ModifierKeys.Windows
            Case Else
                Return Input.ModifierKeys.None
        End Select
    End Function

    ''' <summary>
    ''' Gives left and right modifier keys one shared name, e.g. RightShift becomes "Shift"; other
    ''' keys use their enum name.
    ''' </summary>
    Public Shared Function ConvertKeyToStringWithUniqueModifiers(ByVal value As System.Windows.Input.Key) As String
        Dim ctrl As ModifierKeys = ConvertKeyToModifierKey(value)
        If ctrl = Input.ModifierKeys.None Then
            Return value.ToString
        End If
        Return ctrl.ToString
    End Function

    Public Function CheckModifiers(ByVal ModifierList As System.Collections.Generic.List(Of System.Windows.Input.ModifierKeys)) As Boolean
        ' Requires no duplicates in the input, equal counts and every item held, which makes this
        ' a set-equality test that ignores order.
        If ModifierList.Distinct().Count = ModifierList.Count Then
            If ModifierList.Count = m_ModifiersDown.Count Then
                For Each itm In ModifierList
                    If m_ModifiersDown.Contains(itm) Then
                    Else
                        Return False
                    End If
                Next
                Return True
            End If
        End If
        Return False
    End Function

    Public Function CheckModifiers(ByVal values As String) As Boolean
        ' The converted list is already free of duplicates, so no Distinct check is needed before
        ' comparing counts and members.
        Dim Modifierlist = ConvertModifierStringModifierKeys(values)
        If Modifierlist.Count = m_ModifiersDown.Count Then
            For Each itm In Modifierlist
                If m_ModifiersDown.Contains(itm) Then
                Else
                    Return False
                End If
            Next
            Return True
        End If
        Return False
    End Function

    Public Shared Function IsModifier(ByVal values As String) As Boolean
        If ConvertModifierStringModifierKey(values) = Input.ModifierKeys.None Then
            Return False
        Else
            Return True
        End If
    End Function
#Region "Private"
    ''' <summary>
    ''' Called only after the key itself was newly recorded; keys that map to None are not modifiers
    ''' and are ignored.
    ''' </summary>
    Private Sub AddModifier(ByRef value As System.Windows.Input.Key)
        Dim newmodkey As System.Windows.Input.ModifierKeys = ConvertKeyToModifierKey(value)
        If newmodkey = Input.ModifierKeys.None Then Return
        m_ModifiersDown.AddUnique(newmodkey)
    End Sub
#End Region 'Private
End Class
