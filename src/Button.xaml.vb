' Attaches handlers to a button when it loads and detaches them when it unloads. While loaded, the
' button ignores its access-key presses unless an Alt key is down, and ignores mouse-downs from
' the second click on.
Option Strict On
Option Explicit On
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input


Partial Public Class Button_Base
    Inherits ResourceDictionary

    Private Sub OnLoad(sender As Object, e As RoutedEventArgs)
        Dim b As Button = TryCast(sender, Button)
        If b IsNot Nothing Then
            AccessKeyManager.Register(ChrW(6), b)
            AccessKeyManager.AddAccessKeyPressedHandler(b, AddressOf OnAccessKeyPressed)
            AddHandler b.PreviewMouseDown, AddressOf PreviewMouseDown
        End If

    End Sub

    Private Sub OnUnloaded(Sender As Object, e As RoutedEventArgs)
        Dim b As Button = TryCast(Sender, Button)
        If b IsNot Nothing Then
            ' AddressOf builds new delegates here, but they compare equal to those added in
            ' OnLoad, so these calls remove them.
            AccessKeyManager.RemoveAccessKeyPressedHandler(b, AddressOf OnAccessKeyPressed)
            RemoveHandler b.PreviewMouseDown, AddressOf PreviewMouseDown
        End If
    End Sub

    Private Sub OnAccessKeyPressed(ByVal sender As Object, ByVal e As AccessKeyPressedEventArgs)
        ' Marking the press handled stops the access key from acting.
        If Not Keyboard.IsKeyDown(Key.LeftAlt) AndAlso Not Keyboard.IsKeyDown(Key.RightAlt) Then
            e.Handled = True
        End If
    End Sub

    Private Sub PreviewMouseDown(sender As Object, e As MouseButtonEventArgs)
        ' No double clicks - for datagrid cell editing
        ' Clicking to make a cell edit will sometimes trigger
        ' a mouse double click - don't let this happen 
        If e.ClickCount >= 2 Then
            ' The second press of a double click reports ClickCount 2, so it is stopped here.
            e.Handled = True
        End If

    End Sub

End Class
