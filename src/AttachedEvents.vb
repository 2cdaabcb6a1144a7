' Turns six focus and keyboard events of the element this behavior is attached to into ICommand
' calls. Each event has an attached dependency property that holds a command. Attaching the
' behavior subscribes one handler per event, and detaching unsubscribes them. Each handler hands
' its property to Execute. Execute reads the command from this behavior instance's own property
' values, not from the element. If a command is set and CanExecute agrees, Execute runs it with
' the sender and event arguments as the parameter.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Interactivity

Public Class AttachedEvents
    Inherits Behavior(Of UIElement)

#Region "Public Dependency Properties"

    ''' <summary>
    ''' Each property defaults to Nothing, so an event runs no command until one is set. The same
    ''' register, get and set pattern repeats below for the other five events.
    ''' </summary>
    Public Shared ReadOnly GotFocusProperty As DependencyProperty =
        DependencyProperty.RegisterAttached("GotFocus", GetType(ICommand), GetType(AttachedEvents), New PropertyMetadata(Nothing))

    Public Shared Function GetGotFocus(sender As DependencyObject) As ICommand
        ' TryCast yields Nothing when the stored value is not an ICommand, so callers get Nothing
        ' rather than an exception for a wrong type.
        Return TryCast(sender.GetValue(GotFocusProperty), ICommand)
    End Function

    Public Shared Sub SetGotFocus(source As DependencyObject, value As ICommand)
        source.SetValue(GotFocusProperty, value)
    End Sub

    Public Shared ReadOnly GotKeyboardFocusProperty As DependencyProperty =
        DependencyProperty.RegisterAttached("GotKeyboardFocus", GetType(ICommand), GetType(AttachedEvents), New PropertyMetadata(Nothing))

    Public Shared Function GetGotKeyboardFocus(sender As DependencyObject) As ICommand
        Return TryCast(sender.GetValue(GotKeyboardFocusProperty), ICommand)
    End Function

    Public Shared Sub SetGotKeyboardFocus(source As DependencyObject, value As ICommand)
        source.SetValue(GotKeyboardFocusProperty, value)
    End Sub

    Public Shared ReadOnly KeyDownProperty As DependencyProperty =
        DependencyProperty.RegisterAttached("KeyDown", GetType(ICommand), GetType(AttachedEvents), New PropertyMetadata(Nothing))

    Public Shared Function GetKeyDown(sender As DependencyObject) As ICommand
        Return TryCast(sender.GetValue(KeyDownProperty), ICommand)
    End Function

    Public Shared Sub SetKeyDown(source As DependencyObject, value As ICommand)
        source.SetValue(KeyDownProperty, value)
    End Sub

    Public Shared ReadOnly LostFocusProperty As DependencyProperty =
        DependencyProperty.RegisterAttached("LostFocus", GetType(ICommand), GetType(AttachedEvents), New PropertyMetadata(Nothing))

    Public Shared Function GetLostFocus(sender As DependencyObject) As ICommand
        Return TryCast(sender.GetValue(LostFocusProperty), ICommand)
    End Function

    Public Shared Sub SetLostFocus(source As DependencyObject, value As ICommand)
        source.SetValue(LostFocusProperty, value)
    End Sub

    Public Shared ReadOnly LostKeyboardFocusProperty As DependencyProperty =
        DependencyProperty.RegisterAttached("LostKeyboardFocus", GetType(ICommand), GetType(AttachedEvents), New PropertyMetadata(Nothing))

    Public Shared Function GetLostKeyboardFocus(sender As DependencyObject) As ICommand
        Return TryCast(sender.GetValue(LostKeyboardFocusProperty), ICommand)
    End Function

    Public Shared Sub SetLostKeyboardFocus(source As DependencyObject, value As ICommand)
        source.SetValue(LostKeyboardFocusProperty, value)
    End Sub

    Public Shared ReadOnly PreviewKeyDownProperty As DependencyProperty =
        DependencyProperty.RegisterAttached("PreviewKeyDown", GetType(ICommand), GetType(AttachedEvents), New PropertyMetadata(Nothing))

    Public Shared Function GetPreviewKeyDown(sender As DependencyObject) As ICommand
        Return TryCast(sender.GetValue(PreviewKeyDownProperty), ICommand)
    End Function

    Public Shared Sub SetPreviewKeyDown(source As DependencyObject, value As ICommand)
        source.SetValue(PreviewKeyDownProperty, value)
    End Sub

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Needs AssociatedObject to be set, so it is only called from OnAttached and OnDetaching,
    ''' while the element is available.
    ''' </summary>
    Private Sub AddHandlers()
        AddHandler AssociatedObject.GotFocus, AddressOf OnGotFocus
        AddHandler AssociatedObject.GotKeyboardFocus, AddressOf OnGotKeyboardFocus
        AddHandler AssociatedObject.KeyDown, AddressOf OnKeyDown
        AddHandler AssociatedObject.LostFocus, AddressOf OnLostFocus
        AddHandler AssociatedObject.LostKeyboardFocus, AddressOf OnLostKeyboardFocus
        AddHandler AssociatedObject.PreviewKeyDown, AddressOf OnPreviewKeyDown
    End Sub

    Private Sub RemoveHandlers()
        RemoveHandler AssociatedObject.GotFocus, AddressOf OnGotFocus
        RemoveHandler AssociatedObject.GotKeyboardFocus, AddressOf OnGotKeyboardFocus
        RemoveHandler AssociatedObject.KeyDown, AddressOf OnKeyDown
        RemoveHandler AssociatedObject.LostFocus, AddressOf OnLostFocus
        RemoveHandler AssociatedObject.LostKeyboardFocus, AddressOf OnLostKeyboardFocus
        RemoveHandler AssociatedObject.PreviewKeyDown, AddressOf OnPreviewKeyDown
    End Sub

#End Region

#Region "Overrides"

    ''' <summary>
    ''' Removing before adding keeps each handler subscribed exactly once. RemoveHandler on a
    ''' handler that was never added has no effect, and a repeated attach does not stack duplicate
    ''' subscriptions that would run a command twice per event.
    ''' </summary>
    Protected Overrides Sub OnAttached()
        RemoveHandlers()
        AddHandlers()
        MyBase.OnAttached()
    End Sub

    Protected Overrides Sub OnDetaching()
        ' Unsubscribing here lets the element stop calling into a detached behavior, where
        ' AssociatedObject would no longer match the sender.
        RemoveHandlers()
        MyBase.OnDetaching()
    End Sub

    ''' <summary>
    ''' The dp argument selects which command to run. The remaining arguments are gathered into the
    ''' Parameters array that becomes the command parameter.
    ''' </summary>
    Private Sub Execute(sender As Object, dp As DependencyProperty, ParamArray Parameters() As Object)
        If sender Is AssociatedObject Then
            ' GetValue is read on the behavior itself. A command only fires if it was assigned to
            ' this behavior instance's property for that event.
            Dim c As ICommand = TryCast(GetValue(dp), ICommand)
            If c IsNot Nothing Then
                ' The whole array is passed as one object. For a key press, OnKeyDown yields a
                ' two-element array holding the element and its KeyEventArgs, so the command must
                ' cast its parameter to Object() to reach them.
                Dim e As Object = Parameters
                ' Execute is skipped when CanExecute returns False, so a disabled command silently
                ' ignores the event.
                If c.CanExecute(e) Then
                    c.Execute(e)
                End If
            End If
        End If
    End Sub

    Private Sub OnGotFocus(sender As Object, e As RoutedEventArgs)
        ' The sender is passed twice: once for the AssociatedObject check and once as the first
        ' item of the command parameter.
        Execute(sender, GotFocusProperty, sender, e)
    End Sub

    Private Sub OnGotKeyboardFocus(sender As Object, e As KeyboardFocusChangedEventArgs)
        Execute(sender, GotKeyboardFocusProperty, sender, e)
    End Sub

    Private Sub OnKeyDown(sender As Object, e As KeyEventArgs)
        Execute(sender, KeyDownProperty, sender, e)
    End Sub

    Private Sub OnLostFocus(sender As Object, e As RoutedEventArgs)
        Execute(sender, LostFocusProperty, sender, e)
    End Sub

    Private Sub OnLostKeyboardFocus(sender As Object, e As KeyboardFocusChangedEventArgs)
        Execute(sender, LostKeyboardFocusProperty, sender, e)
    End Sub

    ''' <summary>
    ''' The preview event is raised before KeyDown, so its command runs first and can set e.Handled
    ''' before KeyDown handlers see the key.
    ''' </summary>
    Private Sub OnPreviewKeyDown(sender As Object, e As KeyEventArgs)
        Execute(sender, PreviewKeyDownProperty, sender, e)
    End Sub

#End Region

End Class
