' Lays out a day's calendar events and blocked times over the day grid, and keeps event selection
' in sync both ways between per-event layout wrappers and a bindable EventsSelected collection.
' When EventData changes, Refresh sorts the events, builds fresh EventLayoutWrapper objects with a
' column count, and subscribes to each wrapper's selected, unselected and activated events.
' Wrapper selections reach EventsSelected through OnEventSelected and OnEventRemoved. Changes made
' to EventsSelected from outside reach the wrappers through OnEventsSelectedCollectionChanged.
' Slot and event activations are forwarded to bindable ICommand properties, and
' ContentItemsControl wraps each of its items in a ContentControl that carries the item template.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports Tormevo.Clinic.View.AttachedBehaviors.Extentions
Imports Tormevo.Clinic.ViewModel
Imports Tormevo.Framework

#Region " EventsPanel "

Public Class EventsPanel : Inherits DayGridBase

    ''' <summary>
    ''' Creates the select-all and unselect-all commands for each instance, because their dependency
    ''' properties default to Nothing; a binding that sets those properties replaces these commands.
    ''' </summary>
    Public Sub New()
        Me.SelectAllScheduledEventsCommand = New RelayCommand(AddressOf SelectAllScheduledEvents)
        Me.UnSelectAllScheduledEventsCommand = New RelayCommand(AddressOf UnSelectAllScheduledEvents)
    End Sub

#Region " Dependency Properties "

    Public Shared ReadOnly ScheduledEventTemplateProperty As DependencyProperty =
                           DependencyProperty.Register("ScheduledEventTemplate",
                                                       GetType(DataTemplate),
                                                       GetType(EventsPanel),
                                                       New PropertyMetadata(Nothing))

    Public Property ScheduledEventTemplate As DataTemplate
        Get
            Return GetValue(ScheduledEventTemplateProperty)
        End Get
        Set(value As DataTemplate)
            SetValue(ScheduledEventTemplateProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' The default is a single RoutedCommand created once when the property is registered, so every
    ''' panel that leaves this unset shares that instance until a command is bound; the other
    ''' command properties registered the same way behave alike.
    ''' </summary>
    Public Shared ReadOnly SlotActivatedCommandProperty As DependencyProperty =
                           DependencyProperty.Register("SlotActivatedCommand",
                                                       GetType(ICommand),
                                                       GetType(EventsPanel),
                                                       New PropertyMetadata(New RoutedCommand()))

    Public Property SlotActivatedCommand As ICommand
        Get
            Return GetValue(SlotActivatedCommandProperty)
        End Get
        Set(value As ICommand)
            SetValue(SlotActivatedCommandProperty, value)
        End Set
    End Property

    Public Shared ReadOnly SlotSelectedCommandProperty As DependencyProperty =
                           DependencyProperty.Register("SlotSelectedCommand",
                                                       GetType(ICommand),
                                                       GetType(EventsPanel),
                                                       New PropertyMetadata(New RoutedCommand()))
    Public Property SlotSelectedCommand As ICommand
        Get
            Return GetValue(SlotSelectedCommandProperty)
        End Get
        Set(value As ICommand)
            SetValue(SlotSelectedCommandProperty, value)
        End Set
    End Property

    Public Shared ReadOnly EventButtonActivatedCommandProperty As DependencyProperty =
                           DependencyProperty.Register("EventButtonActivatedCommand",
                                                       GetType(ICommand),
                                                       GetType(EventsPanel),
                                                       New PropertyMetadata(New RoutedCommand()))

    Public Property EventButtonActivatedCommand As ICommand
        Get
            Return GetValue(EventButtonActivatedCommandProperty)
        End Get
        Set(value As ICommand)
            SetValue(EventButtonActivatedCommandProperty, value)
        End Set
    End Property


    Public Shared ReadOnly EventButtonSelectedCommandProperty As DependencyProperty =
                           DependencyProperty.Register("EventButtonSelectedCommand",
                                                       GetType(ICommand),
                                                       GetType(EventsPanel),
                                                       New PropertyMetadata(New RoutedCommand()))

    Public Property EventButtonSelectedCommand As ICommand
        Get
            Return GetValue(EventButtonSelectedCommandProperty)
        End Get
        Set(value As ICommand)
            SetValue(EventButtonSelectedCommandProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Defaults to Nothing; the getter creates a collection on first read, and the change callback
    ''' moves the CollectionChanged subscription whenever a different collection is assigned.
    ''' </summary>
    Public Shared ReadOnly EventsSelectedProperty As DependencyProperty =
                           DependencyProperty.Register("EventsSelected",
                                                       GetType(ThreadSafeObservableCollection(Of ICalendarEvent)),
                                                       GetType(EventsPanel),
                                                       New PropertyMetadata(Nothing, AddressOf OnEventsSelectedChanged))

    Public Property EventsSelected As ThreadSafeObservableCollection(Of ICalendarEvent)
        Get
            Dim storedValue = GetValue(EventsSelectedProperty)

            If storedValue Is Nothing Then
                Dim CreateRetVal = New ThreadSafeObservableCollection(Of ICalendarEvent)
                SetValue(EventsSelectedProperty, CreateRetVal)
                ' SetValue above fires OnEventsSelectedChanged, which already subscribes to this
                ' new collection, so removing before adding leaves exactly one subscription and
                ' each collection change is handled once rather than twice.
                RemoveHandler CreateRetVal.CollectionChanged, AddressOf OnEventsSelectedCollectionChanged
                AddHandler CreateRetVal.CollectionChanged, AddressOf OnEventsSelectedCollectionChanged
                Return CreateRetVal
            Else
                Return GetValue(EventsSelectedProperty)
            End If
        End Get
        Set(value As ThreadSafeObservableCollection(Of ICalendarEvent))
            SetValue(EventsSelectedProperty, value)
        End Set
    End Property

    Public Shared Sub OnEventsSelectedChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        DirectCast(d, EventsPanel).OnEventsSelectedChanged(e)
    End Sub

    ''' <summary>
    ''' The empty default list is created once at registration and shared by every panel that never
    ''' sets EventData; Refresh only reads it.
    ''' </summary>
    Public Shared ReadOnly EventDataProperty As DependencyProperty =
                           DependencyProperty.Register("EventData",
                                                       GetType(IEnumerable(Of ICalendarEvent)),
                                                       GetType(EventsPanel),
                                                       New PropertyMetadata(New List(Of ICalendarEvent), AddressOf OnEventDataChanged))

    Public Property EventData As IEnumerable(Of ICalendarEvent)
        Get
            Return GetValue(EventDataProperty)
        End Get
        Set(value As IEnumerable(Of ICalendarEvent))
            SetValue(EventDataProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Only assigning a different EventData value triggers a full Refresh; adding to or removing
    ''' from an existing sequence does not, because no collection-change subscription is made for
    ''' it.
    ''' </summary>
    Public Shared Sub OnEventDataChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim sender = TryCast(d, EventsPanel)
        If sender Is Nothing Then Exit Sub
        sender.OnEventDataChanged(e)
    End Sub

    Public Shared ReadOnly EventItemCollectionProperty As DependencyProperty =
                           DependencyProperty.Register("EventItemCollection",
                                                       GetType(IList(Of EventLayoutWrapper)),
                                                       GetType(EventsPanel),
                                                       New PropertyMetadata(Nothing))

    Public Property EventItemCollection As IList(Of EventLayoutWrapper)
        Get
            Dim storedValue = GetValue(EventItemCollectionProperty)

            ' An unset value is replaced by an empty list on first read, so the select-all
            ' commands and the selection sync can enumerate without a null check before the first
            ' Refresh; Refresh later overwrites it with the wrappers it builds.
            If storedValue Is Nothing Then
                storedValue = New List(Of EventLayoutWrapper)
                SetValue(EventItemCollectionProperty, storedValue)
            End If

            Return storedValue

        End Get
        Set(value As IList(Of EventLayoutWrapper))
            SetValue(EventItemCollectionProperty, value)
        End Set
    End Property

    Public Shared ReadOnly EventWidthProperty As DependencyProperty =
                           DependencyProperty.Register("EventWidth",
                                                       GetType(Double),
                                                       GetType(EventsPanel),
                                                       New PropertyMetadata(CDbl(0)))
    Public Property EventWidth As Double
        Get
            Return DirectCast(GetValue(EventWidthProperty), Double)
        End Get
        Set(value As Double)
            SetValue(EventWidthProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Set by Refresh from the layout's column count; it stays 0 until a Refresh runs with day
    ''' data.
    ''' </summary>
    Public Shared ReadOnly EventItemColumnCountProperty As DependencyProperty =
                           DependencyProperty.Register("EventItemColumnCount",
                                                       GetType(Integer),
                                                       GetType(EventsPanel),
                                                       New PropertyMetadata(0))

    Public Property EventItemColumnCount As Integer
        Get
            Return DirectCast(GetValue(EventItemColumnCountProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(EventItemColumnCountProperty, value)
        End Set
    End Property

#End Region

#Region " Commands "

#Region " SelectAllScheduledEvents "

    Public Shared ReadOnly SelectAllScheduledEventsCommandProperty As DependencyProperty =
                           DependencyProperty.Register("SelectAllScheduledEventsCommand",
                                                       GetType(ICommand),
                                                       GetType(EventsPanel),
                                                       New PropertyMetadata(Nothing))

    Public Property SelectAllScheduledEventsCommand As ICommand
        Get
            Return GetValue(SelectAllScheduledEventsCommandProperty)
        End Get
        Set(value As ICommand)
            SetValue(SelectAllScheduledEventsCommandProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Select All Scheduled Events
    ''' </summary>
    ''' <param name="value"></param>
    ''' <remarks></remarks>
    Protected Overridable Sub SelectAllScheduledEvents(value As Object)

        ' Only flips IsSelected on the current wrappers. EventsSelected changes only if the
        ' wrappers raise EventSelected as a result, which Refresh routes to OnEventSelected.
        For Each item As EventLayoutWrapper In EventItemCollection
            item.IsSelected = True
        Next item

    End Sub

#End Region

#Region " UnSelectAllScheduledEvents "

    Public Shared ReadOnly UnSelectAllScheduledEventsCommandProperty As DependencyProperty =
                           DependencyProperty.Register("UnSelectAllScheduledEventsCommand",
                                                       GetType(ICommand),
                                                       GetType(EventsPanel),
                                                       New PropertyMetadata(Nothing))

    Public Property UnSelectAllScheduledEventsCommand As ICommand
        Get
            Return GetValue(UnSelectAllScheduledEventsCommandProperty)
        End Get
        Set(value As ICommand)
            SetValue(UnSelectAllScheduledEventsCommandProperty, value)
        End Set
    End Property


    ''' <summary>
    ''' UnSelect All Scheduled Events
    ''' </summary>
    ''' <param name="value"></param>
    ''' <remarks></remarks>
    Protected Overridable Sub UnSelectAllScheduledEvents(value As Object)

        ' Wrappers are cleared one at a time, so any shrinking of EventsSelected arrives item by
        ' item through OnEventRemoved, not as a single Reset.
        For Each item As EventLayoutWrapper In EventItemCollection
            item.IsSelected = False
        Next item

    End Sub

#End Region

#End Region

#Region " Event Methods "

    ''' <summary>
    ''' Pushes changes made to EventsSelected back onto the wrappers, matching wrappers to events
    ''' with Equals on EventData; one event can match several wrappers, and all of them are updated.
    ''' </summary>
    Protected Overridable Sub OnEventsSelectedCollectionChanged(Sender As Object, e As NotifyCollectionChangedEventArgs)
        Select Case e.Action
            Case NotifyCollectionChangedAction.Move
                ' Do nothing.  Don't care about this
            Case NotifyCollectionChangedAction.Reset

                ' when the EventsSelected collection is cleared, all the items should do deselected
                For Each item As EventLayoutWrapper In EventItemCollection
                    ' Recomputing from membership rather than forcing False keeps wrappers
                    ' selected when a Reset leaves items in the collection; after Clear, every
                    ' wrapper ends up unselected.
                    item.IsSelected = EventsSelected.Contains(item.EventData)
                Next item

            ' This covers Add, Remove and Replace. A Replace carries both lists. New items are
            ' marked first and old ones cleared after, unless the event is still in
            ' EventsSelected.
            Case Else
                ' Example: replacing event A with B at one index first sets every wrapper of B to
                ' selected, then sets every wrapper of A to whether A still occurs elsewhere in
                ' EventsSelected, so a duplicate copy of A keeps its wrappers selected.
                If e.NewItems IsNot Nothing Then
                    Dim CollectionItems = e.NewItems.OfType(Of ICalendarEvent)()
                    If CollectionItems.Count > 0 Then
                        For Each itm In CollectionItems
                            ' An event with no matching wrapper, such as one outside the current
                            ' EventData, matches nothing and is skipped.
                            Dim TargetItems = EventItemCollection.Where(Function(EventItem) EventItem.EventData.Equals(itm))
                            For Each ItemsToSetSelected In TargetItems
                                ItemsToSetSelected.IsSelected = True
                            Next
                        Next
                    End If
                End If

                If e.OldItems IsNot Nothing Then
                    Dim CollectionItems = e.OldItems.OfType(Of ICalendarEvent)()
                    If CollectionItems.Count > 0 Then
                        For Each itm In CollectionItems
                            Dim TargetItems = EventItemCollection.Where(Function(EventItem) EventItem.EventData.Equals(itm))
                            For Each ItemsToSetNotSelected In TargetItems
                                ItemsToSetNotSelected.IsSelected = Me.EventsSelected.Contains(itm)
                            Next
                        Next
                    End If
                End If

        End Select

    End Sub

    ''' <summary>
    ''' Detaches from the previous collection so it no longer drives this panel, then attaches
    ''' through the EventsSelected getter. If the new value is Nothing, that getter creates and
    ''' stores a fresh empty collection, which re-enters this callback before it returns.
    ''' </summary>
    Public Overridable Sub OnEventsSelectedChanged(e As DependencyPropertyChangedEventArgs)
        Dim oldCollection = TryCast(e.OldValue, ThreadSafeObservableCollection(Of ICalendarEvent))
        If oldCollection IsNot Nothing Then RemoveHandler oldCollection.CollectionChanged, AddressOf OnEventsSelectedCollectionChanged

        AddHandler EventsSelected.CollectionChanged, AddressOf OnEventsSelectedCollectionChanged

    End Sub

    ''' <summary>
    ''' Passes the sending element, not e, as the command parameter, and calls Execute directly
    ''' without consulting CanExecute.
    ''' </summary>
    Protected Overridable Sub OnSlotActivated(Sender As Object, e As RoutedEventArgs)
        Me.SlotActivatedCommand.Execute(Sender)
    End Sub

    Protected Overridable Sub OnSlotSelected(Sender As Object, e As RoutedEventArgs)
        Me.SlotSelectedCommand.Execute(Sender)
    End Sub

    Protected Overridable Sub OnSlotButtonKeyPressed(Sender As Object, e As KeyboardEventArgs)

    End Sub

    ''' <summary>
    ''' The adorner on the current shell page is removed before the command runs, so the command
    ''' sees the page without the adorning panel; the Nothing check matters because a binding can
    ''' set this command to Nothing.
    ''' </summary>
    Protected Overridable Sub OnEventActivated(e As ICalendarEvent)

        ' Close the Adorning Panel.
        AttachedBehaviorExtentionMethods.RemoveAdornerFromElementThatCastsTo(Of AdorningPanel)(ShellPage.CurrentPage)

        If EventButtonActivatedCommand IsNot Nothing Then
            EventButtonActivatedCommand.Execute(e)
        End If

    End Sub

    ''' <summary>
    ''' When the collection reports this Add, OnEventsSelectedCollectionChanged marks every wrapper
    ''' of the same event as selected, not only the one that raised the event.
    ''' </summary>
    Protected Overridable Sub OnEventSelected(e As ICalendarEvent)
        ' Add the Event to the EventsSelected collection If it is not already added.
        Me.EventsSelected.AddUniqueItem(e)
    End Sub

    ''' <summary>
    ''' When the collection reports this Remove, matching wrappers are set from whether the event is
    ''' still present, so a remaining duplicate keeps them selected.
    ''' </summary>
    Protected Sub OnEventRemoved(e As ICalendarEvent)
        Me.EventsSelected.Remove(e)
    End Sub

    Protected Overridable Sub OnEventButtonKeyPressed(Sender As Object, e As KeyboardEventArgs)
    End Sub

    Public Sub OnEventDataChanged(e As DependencyPropertyChangedEventArgs)
        Refresh()
    End Sub

#End Region

    ''' <summary>
    ''' Rebuilds the layout from scratch. Nothing happens before the control is loaded, and after
    ''' the base refresh nothing more happens without day data. Blocked times are pushed into their
    ''' slot elements with their slot type, then events are sorted and laid out.
    ''' </summary>
    Public Overrides Sub Refresh()
        If Not IsLoaded Then Exit Sub
        MyBase.Refresh()

        If CalendarDayData Is Nothing Then Exit Sub

        ' Blocked Times
        Me.UpdateSlotedItems(Of BlockedTime)(CalendarDayData.BlockedTimes,
            Sub(Element, Item)
                Element.SlotType = Item.SlotType
            End Sub)

        ' Sorted by start ascending and, for equal starts, by end descending, so longer events
        ' come first: 9:00-10:00 precedes 9:00-9:30. Only EndTime carries Descending.
        Dim EventItems = From Items In EventData Select Items Order By Items.StartTime, Items.EndTime Descending

        Dim EventCollection = New EventLayoutWrapperCollection()
        EventCollection.BuildList(EventItems.ToList)

        EventItemColumnCount = EventCollection.ColumnCount
        ' Assigning a new list replaces all wrappers. The previous wrappers are no longer in
        ' EventItemCollection, and the handlers attached to them are not removed.
        EventItemCollection = EventCollection.Events

        ' Handlers are attached only to the wrappers just built, so each of them is subscribed
        ' once.
        For Each EventItem In EventItemCollection
            AddHandler EventItem.EventSelected, AddressOf OnEventSelected
            AddHandler EventItem.EventUnSelected, AddressOf OnEventRemoved
            AddHandler EventItem.EventsActivated, AddressOf OnEventActivated
        Next EventItem

    End Sub

    ''' <summary>
    ''' Slot index for a time of day: minutes since midnight divided by the logical interval,
    ''' rounded down. Example: 10:45 with a 15-minute interval gives 645 / 15 = 43; with 30 minutes,
    ''' 21.5 floors to 21. The date part is ignored. A zero interval gives an infinite quotient that
    ''' CInt cannot convert.
    ''' </summary>
    Public Overloads Function GetIndexByTime(Value As DateTime) As Integer
        GetIndexByTime = CInt(Math.Floor((Value.TimeOfDay.TotalMinutes / Me.LogicalInterval.TotalMinutes)))
    End Function

End Class

#End Region

#Region " ContentItemsControl "

''' <summary>
''' An item that is already a ContentControl is used as its own container. Every other item gets a
''' new ContentControl whose content template and template selector are paired with this control's
''' ItemTemplate and ItemTemplateSelector through AddBindingDP.
''' </summary>
<StyleTypedProperty([Property]:="ItemContainerStyle", StyleTargetType:=GetType(ContentControl))>
Public Class ContentItemsControl : Inherits ItemsControl

    Protected Overrides Function IsItemItsOwnContainerOverride(item As Object) As Boolean
        Return TypeOf item Is ContentControl
    End Function

    Protected Overrides Function GetContainerForItemOverride() As DependencyObject

        Dim ContrainerToReturn As New ContentControl()
        ContrainerToReturn.AddBindingDP(Of ContentItemsControl)(Me, ItemTemplateProperty, ContentControl.ContentTemplateProperty)
        ContrainerToReturn.AddBindingDP(Of ContentItemsControl)(Me, ItemTemplateSelectorProperty, ContentControl.ContentTemplateSelectorProperty)

        Return ContrainerToReturn

    End Function

End Class

#End Region
