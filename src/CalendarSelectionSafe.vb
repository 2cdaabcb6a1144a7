Imports System.Windows.Controls.Primitives

''' <summary>
''' A Calendar that lets go of the mouse after a day or month is picked (so the next click
''' elsewhere is not swallowed) and raises CalendarDayButtonMouseDoubleClick for a double-clicked day.
''' </summary>
Public Class CalendarSelectionSafe
    Inherits Calendar

    ''' <summary>
    ''' Registered with Bubble routing, so when the calendar raises it, the event travels from the
    ''' calendar up through its ancestors and any container above it can handle it.
    ''' </summary>
    Public Shared ReadOnly CalendarDayButtonMouseDoubleClickEvent As RoutedEvent = EventManager.RegisterRoutedEvent("CalendarDayButtonMouseDoubleClick",
        RoutingStrategy.Bubble, GetType(RoutedEventHandler), GetType(CalendarSelectionSafe))

    ''' <summary>
    ''' Both the VB event syntax and XAML attribute handlers go into the element's routed handler
    ''' store, so handlers added either way receive the same event.
    ''' </summary>
    Public Custom Event CalendarDayButtonMouseDoubleClick As RoutedEventHandler
        AddHandler(value As RoutedEventHandler)
            [AddHandler](CalendarDayButtonMouseDoubleClickEvent, value)
        End AddHandler
        RemoveHandler(value As RoutedEventHandler)
            [RemoveHandler](CalendarDayButtonMouseDoubleClickEvent, value)
        End RemoveHandler
        RaiseEvent(sender As Object, e As RoutedEventArgs)
            ' The sender argument is ignored because the routed args already carry the source,
            ' which is the double-clicked day button.
            [RaiseEvent](e)
        End RaiseEvent
    End Event

    Protected Overrides Sub OnGotMouseCapture(e As MouseEventArgs)
        MyBase.OnGotMouseCapture(e)
        ' The calendar keeps the mouse captured after a day or month is picked. Releasing it here
        ' lets the next click elsewhere reach its target. The type check limits this to capture
        ' taken by a day button or the month view, so other captures stay in place.
        If TypeOf e.OriginalSource Is CalendarDayButton OrElse TypeOf e.OriginalSource Is CalendarItem Then Mouse.Capture(Nothing)
    End Sub

    Protected Overrides Sub OnMouseDoubleClick(e As MouseButtonEventArgs)
        MyBase.OnMouseDoubleClick(e)
        Dim element = TryCast(e.OriginalSource, DependencyObject)
        ' Walks up from the clicked visual until it reaches a day button. A double-click on the
        ' header or blank space reaches the root, leaves element as Nothing and raises nothing.
        While element IsNot Nothing AndAlso Not TypeOf element Is CalendarDayButton
            element = VisualTreeHelper.GetParent(element)
        End While
        If element IsNot Nothing Then [RaiseEvent](New RoutedEventArgs(CalendarDayButtonMouseDoubleClickEvent, element))
    End Sub

End Class
