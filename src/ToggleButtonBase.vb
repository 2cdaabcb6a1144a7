' Shared handlers for CheckBox events: a click moves keyboard focus onto the checkbox, and a Space
' key-up flips its check state here rather than in the checkbox's own key handling.
Option Explicit On
Option Strict On
Option Infer On

Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Controls
Imports Tormevo.Logging


Public Class ToggleButtonBase

    ''' <summary>
    ''' Moving keyboard focus to the clicked checkbox lets the following Space key-up
    ''' reach OnPreviewKeyUp.
    ''' </summary>
    Public Shared Sub OnClick(ByVal Sender As Object, ByVal e As RoutedEventArgs)
        Dim chk As CheckBox
        chk = TryCast(Sender, CheckBox)
        Keyboard.Focus(chk)
    End Sub

    Public Shared Sub OnPreviewKeyUp(ByVal Sender As Object, ByVal e As KeyEventArgs)
        Dim chk As CheckBox
        chk = TryCast(Sender, CheckBox)
        If chk Is Nothing Then
            Exit Sub
        End If
        If e.Key = Key.Space Then
            ' Marking the preview event handled keeps the key-up from reaching the checkbox's own
            ' handling, so one press flips the state once.
            e.Handled = True
            ' IsChecked is nullable, so an indeterminate checkbox stays indeterminate, since Not
            ' Nothing gives Nothing.
            chk.IsChecked = Not chk.IsChecked
        End If
    End Sub

End Class
