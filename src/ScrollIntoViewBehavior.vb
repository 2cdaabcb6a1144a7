' Keeps a ListBox's selection to a single item and scrolls that item into view. Each selection
' change that adds items clears the selection and re-selects the first added item. m_InProgress
' stops the nested SelectionChanged events this raises from repeating the reset. Then, if an item
' is selected, the layout pass and ScrollIntoView run later on the dispatcher.
Imports System.Windows.Interactivity
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows
Imports Tormevo.Clinic.ViewModel

Public Class ScrollIntoViewBehavior
    Inherits Behavior(Of ListBox)

    Private m_InProgress As Boolean = False

    Protected Overrides Sub OnAttached()
        MyBase.OnAttached()
        Me.AssociatedObject.AddHandler(Selector.SelectionChangedEvent, New SelectionChangedEventHandler(AddressOf AssociatedObject_SelectionChanged))
    End Sub

    Public Sub AssociatedObject_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)

        If TypeOf sender Is ListBox Then
            Dim targetListBox As ListBox = DirectCast(sender, ListBox)

            If e.AddedItems.Count > 0 And m_InProgress = False Then
                m_InProgress = True
                ' Example: with A selected, adding B in a multi-select list first clears
                ' everything and then selects B, leaving B as the only selection.
                targetListBox.SelectedIndex = -1
                targetListBox.SelectedItem = e.AddedItems.Item(0)
                m_InProgress = False
            End If

            ' SelectedItem was updated, therefore update View
            If Not targetListBox.SelectedItem Is Nothing Then

                Dim selectedEvent As ICalendarEvent = CType(targetListBox.SelectedItem, ICalendarEvent)

                ' BeginInvoke defers the scroll until the dispatcher reaches it, so the selection
                ' is checked again inside, because it may have been cleared by then.
                targetListBox.Dispatcher.BeginInvoke(Sub()

                                                         targetListBox.UpdateLayout()

                                                         If Not IsNothing(targetListBox.SelectedItem) Then

                                                             targetListBox.ScrollIntoView(targetListBox.SelectedItem)

                                                         End If

                                                     End Sub)

            End If
        End If
    End Sub

    Protected Overrides Sub OnDetaching()
        MyBase.OnDetaching()
        Me.AssociatedObject.RemoveHandler(Selector.SelectionChangedEvent, New SelectionChangedEventHandler(AddressOf AssociatedObject_SelectionChanged))

    End Sub

End Class
