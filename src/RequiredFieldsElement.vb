' This class defines the RequiredChanged routed event used by the required-field attached
' properties. The static constructor registers the event as bubbling, with UIElement as its owner,
' and adds FrameworkElement as a further owner. The custom event maps handler add, remove and
' raise onto the routed-event system.
Imports System.Windows

Public Class RequiredFieldsElement
    Inherits FrameworkElement

    Public Shared ReadOnly RequiredChangedEvent As RoutedEvent
    Public Custom Event RequiredChanged As RoutedEventHandler
        AddHandler(value As RoutedEventHandler)
            Me.AddHandler(RequiredChangedEvent, value)
        End AddHandler

        RemoveHandler(value As RoutedEventHandler)
            Me.RemoveHandler(RequiredChangedEvent, value)
        End RemoveHandler

        RaiseEvent(sender As Object, e As RoutedEventArgs)
            Me.RaiseEvent(e)
        End RaiseEvent
    End Event

    Shared Sub New()
        RequiredChangedEvent = EventManager.RegisterRoutedEvent("RequiredChanged", RoutingStrategy.Bubble, GetType(RoutedEventHandler), GetType(UIElement))
        RequiredChangedEvent.AddOwner(GetType(FrameworkElement))
    End Sub
End Class
