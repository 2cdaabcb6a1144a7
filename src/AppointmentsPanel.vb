Imports Tormevo.Clinic.ViewModel
Imports Tormevo.Framework
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input
Imports System.Collections.Specialized

''' <summary>
''' Day column for one CalendarDayData. It draws blocked and bookable time slots and collects the
''' tentative events staff pick into SelectedAvailableEvents.
''' </summary>
Public Class AppointmentsPanel
    Inherits DayGridBase

    Protected m_SelectionsUpdating As Boolean = False
    'This Class subscribes to Apointments Panels DataContextChanged notifications and
    'filters notifications to the underlying child control TimePanel.TimeSlots collection changes
    Protected m_FilterTimeSlots As New MasterCalendarValueConverters.FilterTimeSlots()

    ''' <summary>
    ''' The filter is bound here, before any day data arrives, so it already follows this panel's
    ''' EventSubType when OnCalendarDayDataChanged uses it as the converter for both slot bindings.
    ''' </summary>
    Public Sub New()
        MyBase.New
        'We need to filter out the TimeSlots so that when a TimeSlot object changes an event of the same Subtype 
        'that it the same TimeSlots object is not fired. This causes event overlap.
        'The TimeSlots.EventSubType is the AppointmentsPanels event of that type
        m_FilterTimeSlots.AddBindingDP(Me, EventSubTypeProperty, MasterCalendarValueConverters.FilterTimeSlots.EventSubTypeProperty, UpdateSourceTrigger.Default, Nothing, Nothing, BindingMode.OneWay, Nothing)
        ' A click on a slot's button in the template picks the slot.
        [AddHandler](Primitives.ButtonBase.ClickEvent, New RoutedEventHandler(AddressOf OnItemSelected))
        SetCurrentValue(SelectedAvailableEventsProperty, New ThreadSafeObservableCollection(Of ICalendarEvent))
    End Sub
#Region "Dependency Properties"

    Public Shared ReadOnly ApointmentActivatedCommandProperty As DependencyProperty = _
            DependencyProperty.Register("ApointmentActivatedCommand", GetType(System.Windows.Input.ICommand), GetType(AppointmentsPanel), _
            New PropertyMetadata(New RoutedCommand))
    Public Property ApointmentActivatedCommand As System.Windows.Input.ICommand
        Get
            Return CType(GetValue(ApointmentActivatedCommandProperty), System.Windows.Input.ICommand)
        End Get
        Set(value As System.Windows.Input.ICommand)
            SetValue(ApointmentActivatedCommandProperty, value)
        End Set
    End Property

    Public Shared ReadOnly SelectedTimeSlotChangedCommandProperty As DependencyProperty = _
            DependencyProperty.Register("SelectedTimeSlotChangedCommand", GetType(System.Windows.Input.ICommand), GetType(AppointmentsPanel), _
            New PropertyMetadata(New RoutedCommand))
    Public Property SelectedTimeSlotChangedCommand As System.Windows.Input.ICommand
        Get
            Return CType(GetValue(SelectedTimeSlotChangedCommandProperty), System.Windows.Input.ICommand)
        End Get
        Set(value As System.Windows.Input.ICommand)
            SetValue(SelectedTimeSlotChangedCommandProperty, value)
        End Set
    End Property

    Public Shared ReadOnly AppointmentsPanelSlotStyleProperty As DependencyProperty =
            DependencyProperty.Register("AppointmentsPanelSlotStyle", GetType(Style), GetType(AppointmentsPanel),
            New PropertyMetadata(Nothing))
    Public Property AppointmentsPanelSlotStyle As Style
        Get
            Return CType(GetValue(AppointmentsPanelSlotStyleProperty), Style)
        End Get
        Set(value As Style)
            SetValue(AppointmentsPanelSlotStyleProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Items are added in place rather than the property being replaced, so
    ''' OnSelectedAvailibleEventCollectionChanged pushes each change to the bound source.
    ''' </summary>
    Public Shared ReadOnly SelectedAvailableEventsProperty As DependencyProperty =
            DependencyProperty.Register("SelectedAvailableEvents", GetType(ThreadSafeObservableCollection(Of ICalendarEvent)), GetType(AppointmentsPanel),
            New FrameworkPropertyMetadata(New ThreadSafeObservableCollection(Of ICalendarEvent) _
                , New PropertyChangedCallback(AddressOf OnSelectedAvailableEventsChanged)))
    Public Property SelectedAvailableEvents As ThreadSafeObservableCollection(Of ICalendarEvent)
        Get
            Return CType(GetValue(SelectedAvailableEventsProperty), ThreadSafeObservableCollection(Of ICalendarEvent))
        End Get
        Set(value As ThreadSafeObservableCollection(Of ICalendarEvent))
            SetValue(SelectedAvailableEventsProperty, value)
        End Set
    End Property

    Public Shared ReadOnly EventSubTypeProperty As DependencyProperty =
            DependencyProperty.Register("EventSubType", GetType(CalendarEventSubType), GetType(AppointmentsPanel),
            New PropertyMetadata(Nothing))
    ''' <summary>
    ''' Picking a slot reads DefaultTime and MinimumTime from this value, so it has to be set before
    ''' slots become clickable.
    ''' </summary>
    Public Property EventSubType As CalendarEventSubType
        Get
            Return CType(GetValue(EventSubTypeProperty), CalendarEventSubType)
        End Get
        Set(value As CalendarEventSubType)
            SetValue(EventSubTypeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TimeSlotsProperty As DependencyProperty = _
        DependencyProperty.Register("TimeSlots", GetType(Collections.Generic.IList(Of TimeSlot)), GetType(AppointmentsPanel), _
        New PropertyMetadata(Nothing))
    ''' <summary>
    ''' Reading never returns Nothing. An unset value is replaced by a stored empty list, so reading
    ''' the property also writes it.
    ''' </summary>
    Public Property TimeSlots() As Collections.Generic.IList(Of TimeSlot)
        Get
            Dim ts As Object = GetValue(TimeSlotsProperty)
            If ts Is Nothing Then
                ts = New Collections.Generic.List(Of TimeSlot)
                SetValue(TimeSlotsProperty, ts)
            End If
            Return CType(GetValue(TimeSlotsProperty), Collections.Generic.IList(Of TimeSlot))
        End Get
        Set(ByVal value As Collections.Generic.IList(Of TimeSlot))
            SetValue(TimeSlotsProperty, value)
        End Set
    End Property
    'Collection of UnReserverd Time that may be used to create events
    'Only time within this array is available for Clinic Events
    'TimeSlots define booking rules never an atemt to acualy ressurve the time slot
    Public Shared ReadOnly AvailableTimeSlotsProperty As DependencyProperty = _
        DependencyProperty.Register("AvailableTimeSlots", GetType(Collections.Generic.IList(Of TimeSlot)), GetType(AppointmentsPanel), _
        New PropertyMetadata(Nothing))
    ''' <summary>
    ''' Never Nothing when read. An empty list means every availability check returns False and
    ''' every refit gives up.
    ''' </summary>
    Public Property AvailableTimeSlots() As Collections.Generic.IList(Of TimeSlot)
        Get
            Dim ts As Object = GetValue(AvailableTimeSlotsProperty)
            If ts Is Nothing Then
                ts = New Collections.Generic.List(Of TimeSlot)
                SetValue(AvailableTimeSlotsProperty, ts)
            End If
            Return CType(GetValue(AvailableTimeSlotsProperty), Collections.Generic.IList(Of TimeSlot))
        End Get
        Set(ByVal value As Collections.Generic.IList(Of TimeSlot))
            SetValue(AvailableTimeSlotsProperty, value)
        End Set
    End Property

#End Region
#Region "Routed Event"

    ''' <summary>
    ''' This event bubbles, so a containing calendar can handle it once for all of its day panels.
    ''' </summary>
    Public Shared ReadOnly SelectedAvailibleEventsChangedEvent As RoutedEvent = EventManager.RegisterRoutedEvent("SelectedAvailibleEventsChanged", RoutingStrategy.Bubble, _
                                                                                                                GetType(RoutedEventHandler), GetType(UIElement))
    Public Custom Event SelectedAvailibleEventsChanged As RoutedEventHandler
        AddHandler(ByVal value As RoutedEventHandler)
            Me.AddHandler(SelectedAvailibleEventsChangedEvent, value)
        End AddHandler
        RemoveHandler(ByVal value As RoutedEventHandler)
            Me.RemoveHandler(SelectedAvailibleEventsChangedEvent, value)
        End RemoveHandler
        RaiseEvent(ByVal sender As Object, ByVal e As RoutedEventArgs)
            Me.RaiseEvent(e)
        End RaiseEvent
    End Event
#End Region
#Region "Commands"
    'TimeBlock that represents an Available TimeSlot was clicked

    Public ReadOnly Property ItemSelectedCommand() As ICommand
        Get
            ' Each read builds a new command instance, so the object bound to the template is not
            ' shared between reads.
            Return New RelayControlCommand(AddressOf OnItemSelectedCommand)
        End Get
    End Property

#End Region
#Region "Control Event Handlers"
    Public Shared Sub OnSelectedAvailableEventsChanged(ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        If d Is Nothing Then Exit Sub
        CType(d, AppointmentsPanel).OnSelectedAvailableEventsChanged(e)
    End Sub
#End Region
#Region "Event Handlers"
    ''' <summary>
    ''' The base runs first so its bindings refresh before the slot bindings are attached. With no
    ''' day data, nothing is bound.
    ''' </summary>
    Public Overrides Sub OnCalendarDayDataChanged(ByVal e As System.Windows.DependencyPropertyChangedEventArgs)
        'This will refresh all events binded to by the panel
        MyBase.OnCalendarDayDataChanged(e)
        If CalendarDayData Is Nothing Then Exit Sub
        'This Class subscribes to Apointments Panels DataContextChanged notifications and
        'filters notifications to the underlying child control TimePanel.TimeSlots collection changes
        Me.AddBindingINotify(Of ICalendarDay)(CalendarDayData, "TimeSlots", TimeSlotsProperty, UpdateSourceTrigger.Default, m_FilterTimeSlots, Nothing, BindingMode.Default)

        'Call the generic method
        Me.AddBindingINotify(Of ICalendarDay)(CalendarDayData, "AvailableTimeSlots", AvailableTimeSlotsProperty, UpdateSourceTrigger.Default, m_FilterTimeSlots, Nothing, BindingMode.Default)
    End Sub

    Public Sub SlotsChanged()

    End Sub
#End Region
#Region "Event Body"
    ''' <summary>
    ''' Only slots whose type is available create an event. Any other parameter or slot type is
    ''' ignored.
    ''' </summary>
    Protected Sub OnItemSelectedCommand(ByVal value As Object)
        Dim d As TimeSlotData = TryCast(value, TimeSlotData)
        If d Is Nothing Then Exit Sub
        If d.SlotType.IsAvailable Then
            'Create 
            Dim Resources As New Collections.Generic.List(Of CalendarResource)
            ' Resources stays empty unless the day belongs to a resource.
            If TypeOf (CalendarDayData) Is IResourceDay Then
                'If this is ResourceDay that means time can be associated with a resource
                Resources.Add(CType(CalendarDayData, IResourceDay).Resource)
            End If
            ' The length comes from the subtype, not the slot. With a 9:15 start and a DefaultTime
            ' of 30, the end is 9:45. If that overruns the free time,
            ' AddSelectedConnectedAvailableEvent refits it.
            Dim ce = New Tormevo.Clinic.ViewModel.CalendarEvent() With {.StartTime = d.StartTime, .EndTime = d.StartTime.AddMinutes(EventSubType.DefaultTime),
                          .Description = "SelectedTimeSlot", .EventSubType = EventSubType, _
                .SlotType = d.SlotType, .Group = CalendarDayData.Group, .Resources = Resources}

            AddSelectedConnectedAvailableEvent(ce)
        End If
    End Sub
    'Depriciated
    Protected Sub OnItemSelected(Sender As Object, e As RoutedEventArgs)
        'Is the selected object a Control
        Dim f As FrameworkElement = TryCast(e.OriginalSource, FrameworkElement)
        If f Is Nothing Then Exit Sub
        'Get the element we clicked on and Is it has the DataContext of Available TimeSlot 
        Dim d As TimeSlotData = TryCast(f.DataContext, TimeSlotData)
        If d Is Nothing Then Exit Sub
        If d.SlotType.IsAvailable Then
            'Add the default time if this event
            'This method supports the AddAppointmentsButtonTemplate Button clicked
            'Create 
            Dim Resources As New Collections.Generic.List(Of CalendarResource)
            If TypeOf (CalendarDayData) Is IResourceDay Then
                'If this is ResourceDay that means time can be associated with a resource
                Resources.Add(CType(CalendarDayData, IResourceDay).Resource)
            End If
            Dim ce = New Tormevo.Clinic.ViewModel.CalendarEvent() With {.StartTime = d.StartTime, .EndTime = d.EndTime,
                          .Description = "SelectedTimeSlot", .EventSubType = EventSubType, _
                .SlotType = d.SlotType, .Group = CalendarDayData.Group, .Resources = Resources}

            AddSelectedConnectedAvailableEvent(ce)
        End If
    End Sub

#Region "Keyboard"

    ''' <summary>
    ''' Does nothing here. Derived panels override it to handle keys on appointment buttons.
    ''' </summary>
    Protected Overridable Sub OnAppointmentButtonKeyPressed(Sender As Object, e As System.Windows.Input.KeyboardEventArgs)
    End Sub

#End Region 'Keyboard
#Region "Selected Appointemnt Events"

    ''' <summary>
    ''' Removing before adding keeps the handler from being attached twice to the same collection
    ''' when this runs again.
    ''' </summary>
    Public Overridable Sub OnSelectedAvailableEventsChanged(ByVal e As DependencyPropertyChangedEventArgs)
        'This will attach to the Collectin Chaged Event of the underlying collection
        'We need it since we extended a normal ObservableCollection to use a dispatcher
        Dim oldEvents = TryCast(e.OldValue, ThreadSafeObservableCollection(Of ICalendarEvent))
        If oldEvents IsNot Nothing Then RemoveHandler oldEvents.CollectionChanged, AddressOf OnSelectedAvailibleEventCollectionChanged
        RemoveHandler SelectedAvailableEvents.CollectionChanged, AddressOf OnSelectedAvailibleEventCollectionChanged
        AddHandler SelectedAvailableEvents.CollectionChanged, AddressOf OnSelectedAvailibleEventCollectionChanged
    End Sub

    ''' <summary>
    ''' Adding to the collection leaves the property value unchanged, so the binding would not push
    ''' it on its own. UpdateSource pushes it explicitly.
    ''' </summary>
    Protected Sub OnSelectedAvailibleEventCollectionChanged(ByVal sender As Object, ByVal e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)
        'This works becouse we reset the collection from the BaseCalendar
        Dim be = BindingOperations.GetBindingExpression(Me, SelectedAvailableEventsProperty)
        ' With no binding there is no source to update.
        If be Is Nothing Then Exit Sub
        be.UpdateSource()
    End Sub


#End Region
#End Region
#Region "Form Generated Code"

    Protected Overrides Sub Control_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Slot items are only built once the control is loaded, so Refresh has to run here.
        Refresh()
    End Sub

    ''' <summary>
    ''' Refreshes this UI layer quickly
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub Refresh()
        ' Before Loaded there are no elements to update.
        If Not IsLoaded Then Exit Sub
        MyBase.Refresh()
        If CalendarDayData Is Nothing Then Exit Sub

        ' Blocked times are applied first, before any availability pass.
        UpdateSlotedItems(CalendarDayData.BlockedTimes, Sub(Element, Item) Element.SlotType = Item.SlotType)
        ' Precedence groups come from the day data in ascending order, but each pass reads the
        ' filtered TimeSlots. A group can therefore match nothing and make an empty pass.
        Dim arrangements = (From Items In CalendarDayData.TimeSlots Select Items.SlotType.PrecedenceID).Distinct.OrderBy(Function(PrecedenceID) PrecedenceID)

        If arrangements IsNot Nothing AndAlso arrangements.Count > 0 Then
            'Adding TimeSlotData to TimeLine
            For Each arrangement In arrangements
                ' The local copy binds the deferred query to this iteration's PrecedenceID. The
                ' query is enumerated inside UpdateSlotedItems.
                Dim _arrangement = arrangement
                Dim _Times = From Items In TimeSlots Where Items.SlotType.PrecedenceID = _arrangement
                ' If an element is updated by more than one pass, the higher PrecedenceID is
                ' assigned last.
                UpdateSlotedItems(_Times, Sub(Item, _Time) Item.SlotType = _Time.SlotType)
            Next
        End If
    End Sub
#End Region
#Region "Diagnostics"
    Public Sub test(ByVal _Event As ICalendarEvent)

    End Sub
#End Region

#Region "Selected Events"
    'These are AvailableTimeBlocks as defined by the week template & modified by Existing matching events
    'This value can be Mutated at this level

    Public Sub AddSelectedConnectedAvailableEvent(ByVal _Event As ICalendarEvent)
        'This is to be used ONLY when the newly created Event is KNOWN to be inside of an AvailableTimeBlock
        'This only rechecks if the event is periface to a prevoius time slot and updates its duration if ness
        If Not GetIsSlotAvailable(_Event) Then
            'The time slot is available but the duration needs adjusting
            'Find the Closest AvailableTimeSlot to periface to the sort order from low-high picks the first

            Dim _TimeSlot = (From _AvailableSlot In AvailableTimeSlots Where _
                             _AvailableSlot.EndTime > _Event.StartTime AndAlso _AvailableSlot.StartTime <= _Event.StartTime AndAlso _
                             _AvailableSlot.EndTime.TotalMinutes - _AvailableSlot.StartTime.TotalMinutes >= _Event.EventSubType.MinimumTime _
                             Order By _AvailableSlot.EndTime Descending).FirstOrDefault

            ' The event is moved back to end where the slot ends and is cut to MinimumTime. For a
            ' 9:00–10:00 slot, a 9:50 start and a MinimumTime of 20, the event becomes 9:40–10:00.
            ' The slot is at least MinimumTime long, so the new start never falls before the
            ' slot's start. When no slot holds the start, the event is dropped without notice.
            If _TimeSlot IsNot Nothing Then
                'Hold the event end time constant
                _Event.EndTime = _TimeSlot.EndTime
                'Set the new StartTime to MinimumTime less than End Time
                _Event.StartTime = _Event.EndTime.AddMinutes(-(_Event.EventSubType.MinimumTime))
            Else
                'Time no longer Avalible
                Exit Sub
            End If
        End If
        'Setting the Duration records event duration updates                
        SelectedAvailableEvents.Add(_Event)
    End Sub

    ''' <summary>
    ''' An event that does not fit wholly inside one available slot is dropped without notice, and
    ''' no refit is tried.
    ''' </summary>
    Public Sub AddSelectedAvailableEvent(ByVal _Event As ICalendarEvent)
        'This is to be used ONLY if the newly selected event is KNOWN to be inside of an AvailableTimeBlock and does not need to be checked again
        'This enumareates though the available time slots and finds the available time that closest follows the StartTimeBlock
        'and reatins  it as the new EndTime
        If GetIsSlotAvailable(_Event) Then SelectedAvailableEvents.Add(_Event)
    End Sub

    ''' <summary>
    ''' True when no slot of at least MinimumTime minutes has the start strictly inside it. A start
    ''' exactly on a slot's StartTime does not count as inside.
    ''' </summary>
    Public Function GetIsSlotedEventAvailable(ByVal Value As ICalendarEvent) As Boolean
        Return (From _AvailableSlot In AvailableTimeSlots Where _
                                            _AvailableSlot.EndTime > Value.StartTime AndAlso _AvailableSlot.StartTime < Value.StartTime AndAlso _
                                            _AvailableSlot.EndTime.TotalMinutes - _AvailableSlot.StartTime.TotalMinutes >= Value.EventSubType.MinimumTime).Count = 0
    End Function

    ''' <summary>
    ''' True when one slot holds the whole span. The extra overlap tests reject zero-length spans at
    ''' a slot edge, such as start = end = slot end. An empty slot list gives False.
    ''' </summary>
    Public Function GetIsSlotAvailable(ByVal Value As IDuration) As Boolean
        Return AvailableTimeSlots.Any(Function(_AvailableSlot) Value.StartTime >= _AvailableSlot.StartTime AndAlso Value.EndTime <= _AvailableSlot.EndTime _
                 AndAlso Value.StartTime < _AvailableSlot.EndTime AndAlso Value.EndTime > _AvailableSlot.StartTime)
    End Function

    ''' <summary>
    ''' Counts the day's slots of the given subtype whose type name equals the Available enum name
    ''' and that contain StartTime. EndTime is not used.
    ''' </summary>
    Public Function GetAvailabilityCountPerAppointmentButton(ByVal StartTime As TimeSpan, ByVal EndTime As TimeSpan, ByVal EventSubTypeID As Integer) As Integer
        ' Only time of day is compared, with the slot end excluded. For a 9:00–12:00 slot, 11:59
        ' counts and 12:00 does not. A slot whose end time of day comes before its start never
        ' matches.
        Return (From _AvailableSlot In CalendarDayData.AvailableTimeSlots Where
                (_AvailableSlot.SlotType.Name = AppointmentModule.TimeSlotType.Available.ToString AndAlso
                _AvailableSlot.EventSubType.ID = EventSubTypeID AndAlso
                StartTime >= _AvailableSlot.StartTime.TimeOfDay AndAlso
                StartTime < _AvailableSlot.EndTime.TimeOfDay)).Count
    End Function
#End Region
End Class
