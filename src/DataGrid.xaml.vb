Option Strict On
Option Explicit On
Imports System.Windows
Imports System.Windows.Input
Partial Public Class DataGridBase
    Inherits ResourceDictionary

    Private Sub OnLoad(sender As Object, e As RoutedEventArgs)
        Dim s As UIElement = TryCast(sender, UIElement)
        ' Paired with the removal in OnUnloaded so the handler does not pile up across reloads.
        AccessKeyManager.AddAccessKeyPressedHandler(s, AddressOf OnAccessKeyPressedEvent)
    End Sub


    Private Sub OnUnloaded(Sender As Object, e As RoutedEventArgs)
        Dim s As UIElement = TryCast(Sender, UIElement)
        AccessKeyManager.RemoveAccessKeyPressedHandler(s, AddressOf OnAccessKeyPressedEvent)
    End Sub

    ' Turn Invisible the Enter Key when edit cell in DateGrid, although it simulates turn visible the shift + enter
    ' As this is based on shift & enter trick, focus cell will receive an extra enter and should not be visible
    Private Sub OnAccessKeyPressedEvent(ByVal sender As Object, ByVal e As AccessKeyPressedEventArgs)
        ' Key state is read at the moment of the event: a bare Enter is swallowed, while Enter
        ' with either Shift key held still goes through.
        If ((Keyboard.IsKeyDown(Key.Return) = True) AndAlso
            (Keyboard.IsKeyDown(Key.LeftShift) = False) AndAlso
            (Keyboard.IsKeyDown(Key.RightShift) = False)
           ) Then
            e.Handled = True
        End If
    End Sub

End Class
