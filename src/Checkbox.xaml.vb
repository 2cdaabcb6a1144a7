' Gives a clicked checkbox keyboard focus.
Option Strict On
Option Explicit On
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Partial Public Class CheckboxBase
    Inherits ResourceDictionary

    Sub OnClick(Sender As Object, e As RoutedEventArgs)
        Dim Chk As CheckBox = TryCast(Sender, CheckBox)
        ' Focus is set on click so that later key presses go to this checkbox.
        Keyboard.Focus(Chk)
    End Sub

End Class
