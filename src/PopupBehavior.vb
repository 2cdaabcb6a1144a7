' Attached properties let an element inside a ModalPopupControl drive that popup. PopupClose
' closes the popup when it turns from False to True, and IsResultValid passes each new value to
' the popup's SetPopupIsValid. Both change callbacks find the popup through GetParentPopup, which
' walks logical Parent links upward, so nothing happens for an element that has no popup above it.
Imports System.ComponentModel
Imports System.Windows


Public Class PopupBehavior
    Public Shared ReadOnly PopupCloseProperty As DependencyProperty = DependencyProperty.RegisterAttached("PopupClose",
        GetType(Boolean), GetType(PopupBehavior), New UIPropertyMetadata(False, New PropertyChangedCallback(AddressOf OnPopupCloseChanged)))

    Public Shared ReadOnly IsResultValidProperty As DependencyProperty = DependencyProperty.RegisterAttached("IsResultValid",
        GetType(Boolean), GetType(PopupBehavior), New UIPropertyMetadata(False, New PropertyChangedCallback(AddressOf OnIsResultValidChanged)))

    Public Shared Function GetPopupClose(source As DependencyObject) As Boolean
        Return CBool(source.GetValue(PopupCloseProperty))
    End Function

    Public Shared Sub SetPopupClose(source As DependencyObject, value As Boolean)
        source.SetValue(PopupCloseProperty, value)
    End Sub

    Public Shared Function GetIsResultValid(source As DependencyObject) As Boolean
        Return CBool(source.GetValue(IsResultValidProperty))
    End Function

    Public Shared Sub SetIsResultValid(source As DependencyObject, value As Boolean)
        source.SetValue(IsResultValidProperty, value)
    End Sub


    ''' <summary>
    ''' Only a False-to-True change closes the popup. Setting False rearms the trigger so the next
    ''' True closes again, while setting True again when it is already True raises no change
    ''' callback at all.
    ''' </summary>
    Private Shared Sub OnPopupCloseChanged(sender As DependencyObject, e As DependencyPropertyChangedEventArgs)
        If Not CBool(e.OldValue) AndAlso CBool(e.NewValue) Then

            Dim popup As ModalPopupControl = GetParentPopup(sender)
            If popup IsNot Nothing Then
                popup.ClosePopup()
            End If
        End If
    End Sub

    Private Shared Sub OnIsResultValidChanged(sender As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim popup As ModalPopupControl = GetParentPopup(sender)
        If popup IsNot Nothing Then
            popup.SetPopupIsValid(CBool(e.NewValue))
        End If
    End Sub

    ''' <summary>
    ''' The walk starts at the sender's own Parent, so the sender itself is never returned even if
    ''' it is a ModalPopupControl. The result is Nothing when the chain ends without reaching one.
    ''' </summary>
    Public Shared Function GetParentPopup(sender As Object) As ModalPopupControl
        If sender Is Nothing Then Return Nothing
        Dim current As Object = DirectCast(sender, FrameworkElement).Parent
        While current IsNot Nothing AndAlso Not TypeOf current Is ModalPopupControl
            current = DirectCast(current, FrameworkElement).Parent
        End While
        If TypeOf current Is ModalPopupControl Then
            Return DirectCast(current, ModalPopupControl)
        End If
        Return Nothing
    End Function
End Class
