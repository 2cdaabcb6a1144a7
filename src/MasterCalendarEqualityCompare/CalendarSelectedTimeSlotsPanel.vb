' Keeps a WPF Canvas in step with a collection of selected calendar events by drawing one
' CalendarSelectedAppointmentSlot child per event. Replacing SelectedTimeSlots moves the
' CollectionChanged handler to the new collection and rebuilds the children. Later adds, removes,
' replaces and resets each update only the matching children. Every slot or gripper entering
' Children is bound to this panel's sub type, size and commands. Events are matched by first
' setting a CompareAddedCalendarEvent as the event's EqualityComparerToUse and then calling its
' Equals.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input
Imports Tormevo.Framework
Imports Tormevo.Clinic
Imports Tormevo.Clinic.ViewModel

Namespace MasterCalendarEqualityCompare
''' <summary>
''' Two events are equal when their groups are both Nothing or equal, their resource collections
''' hold the same members, and their ID, start and end times are equal.
''' </summary>
Public Class CompareAddedCalendarEvent
    Inherits EqualityComparer(Of ViewModel.ICalendarEvent)
    Public Overrides Function Equals(x As ICalendarEvent, y As ICalendarEvent) As Boolean

        If x.Group Is Nothing Then
            If y.Group IsNot Nothing Then
                Return False
            End If
        Else
            If y.Group Is Nothing Then
                Return False
            End If
            If Not (x.Group = y.Group) Then
                Return False
            End If
        End If

        If x.Resources Is Nothing Then
            If y.Resources IsNot Nothing Then
                Return False
            End If
        Else
            If y.Resources Is Nothing Then
                Return False
            End If
            ' rc counts the members of x found in y, and must equal both counts. For example, x
            ' {A,B} and y {A,B,C} give rc 2 against a y count of 3, so they differ. Members are
            ' counted per occurrence, so x {A,A} and y {A,B} give rc 2 and pass this check.
            Dim rc As Integer = x.Resources.Where(Function(r) y.Resources.Contains(r)).Count
            If rc <> y.Resources.Count OrElse rc <> x.Resources.Count Then
                Return False
            End If
        End If

        ' Reached only when the group and resource checks pass; And evaluates all three
        ' comparisons.
        Return x.ID = y.ID _
           And x.StartTime = y.StartTime _
           And x.EndTime = y.EndTime

    End Function

    ''' <summary>
    ''' Every event hashes to 0, so hash-based collections place all events in one bucket and decide
    ''' by Equals alone.
    ''' </summary>
    Public Overrides Function GetHashCode(obj As ICalendarEvent) As Integer
        Return 0
    End Function
End Class
End Namespace

Public Class CalendarSelectedTimeSlotsPanel

    Inherits Canvas

    ''' <summary>
    ''' The default is computed once, when the class is initialised, from DateTime.Today at that
    ''' moment.
    ''' </summary>
    Public Shared ReadOnly CurrentDateProperty As DependencyProperty = DependencyProperty.Register("CurrentDate", GetType(DateTime), GetType(CalendarSelectedTimeSlotsPanel), New PropertyMetadata(New DateTime(DateTime.Today.Ticks)))
    Public Property CurrentDate As DateTime
        Get
            Return DirectCast(GetValue(CurrentDateProperty), DateTime)
        End Get
        Set(value As DateTime)
            SetValue(CurrentDateProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' The default empty list is shared through the metadata; with it, ValidateTimeSlot returns
    ''' False for any range.
    ''' </summary>
    Public Shared ReadOnly TimeSlotsProperty As DependencyProperty = DependencyProperty.Register("TimeSlots", GetType(IEnumerable(Of TimeSlot)), GetType(CalendarSelectedTimeSlotsPanel), New PropertyMetadata(New List(Of TimeSlot)))
    Public Property TimeSlots As IEnumerable(Of TimeSlot)
        Get
            Return DirectCast(GetValue(TimeSlotsProperty), IEnumerable(Of TimeSlot))
        End Get
        Set(value As IEnumerable(Of TimeSlot))
            SetValue(TimeSlotsProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Each panel replaces this default with its own collection in New, so none shares it.
    ''' </summary>
    Public Shared ReadOnly SelectedTimeSlotsProperty As DependencyProperty = DependencyProperty.Register("SelectedTimeSlots", GetType(ThreadSafeObservableCollection(Of ICalendarEvent)),
                                                                                                         GetType(CalendarSelectedTimeSlotsPanel),
                                                                                                         New FrameworkPropertyMetadata(New ThreadSafeObservableCollection(Of ICalendarEvent), AddressOf OnSelectedTimeSlotsChanged))
    Public Property SelectedTimeSlots As ThreadSafeObservableCollection(Of ICalendarEvent)
        Get
            Return DirectCast(GetValue(SelectedTimeSlotsProperty), ThreadSafeObservableCollection(Of ICalendarEvent))
        End Get
        Set(value As ThreadSafeObservableCollection(Of ICalendarEvent))
            SetValue(SelectedTimeSlotsProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Setting the value raises OnSelectedTimeSlotsChanged, which attaches the CollectionChanged
    ''' handler to this panel's own collection from the start.
    ''' </summary>
    Public Sub New()
        SetCurrentValue(SelectedTimeSlotsProperty, New ThreadSafeObservableCollection(Of ICalendarEvent))
    End Sub

    Public Shared ReadOnly EventSubTypeProperty As DependencyProperty = DependencyProperty.Register("EventSubType", GetType(CalendarEventSubType), GetType(CalendarSelectedTimeSlotsPanel), New PropertyMetadata(New CalendarEventSubType))
    Public Property EventSubType As CalendarEventSubType
        Get
            Return DirectCast(GetValue(EventSubTypeProperty), CalendarEventSubType)
        End Get
        Set(value As CalendarEventSubType)
            SetValue(EventSubTypeProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Slots receive this command through a one-way binding made in
    ''' CalendarSelectedAppointmentSlotAdded.
    ''' </summary>
    Public Shared ReadOnly SlotsActivatedProperty As DependencyProperty = DependencyProperty.Register("SlotsActivated", GetType(ICommand), GetType(CalendarSelectedTimeSlotsPanel), New PropertyMetadata(New RoutedCommand))
    Public Property SlotsActivated As ICommand
        Get
            Return DirectCast(GetValue(SlotsActivatedProperty), ICommand)
        End Get
        Set(value As ICommand)
            SetValue(SlotsActivatedProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Each read creates a new RelayCommand; slots and grippers bind to it by the name
    ''' "CancelSelectedEvent".
    ''' </summary>
    Public ReadOnly Property CancelSelectedEvent As ICommand
        Get
            Return New RelayCommand(New Action(Of Object)(AddressOf OnCancelSelectedEventActivated))
        End Get
    End Property

    ''' <summary>
    ''' Removing the event from SelectedTimeSlots raises CollectionChanged, and the Remove branch
    ''' then calls RemoveChild to drop its slot and gripper.
    ''' </summary>
    Public Sub OnCancelSelectedEventActivated(EventItem As Object)

        Dim calenderEventToRemove As ICalendarEvent = TryCast(EventItem, ICalendarEvent)

        ' The comparer is set before Remove, so the event is matched by group, resources, ID and
        ' times.
        calenderEventToRemove.EqualityComparerToUse = New MasterCalendarEqualityCompare.CompareAddedCalendarEvent

        SelectedTimeSlots.Remove(calenderEventToRemove)

    End Sub

    Public Event SlotsChanged()

    ''' <summary>
    ''' Shared property-changed callback that forwards to the instance method, so subclasses can
    ''' override the handling.
    ''' </summary>
    Public Shared Sub OnSelectedTimeSlotsChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        DirectCast(d, CalendarSelectedTimeSlotsPanel).OnSelectedTimeSlotsChanged(e)
    End Sub
    ''' <summary>
    ''' Detaches from the old collection, rebuilds the children, then subscribes to the current one.
    ''' Removing before adding keeps at most one subscription even when the same collection is set
    ''' again.
    ''' </summary>
    Public Overridable Sub OnSelectedTimeSlotsChanged(e As DependencyPropertyChangedEventArgs)
        Dim oldSlots As ThreadSafeObservableCollection(Of ICalendarEvent) = TryCast(e.OldValue, ThreadSafeObservableCollection(Of ICalendarEvent))
        If oldSlots IsNot Nothing Then
            RemoveHandler oldSlots.CollectionChanged, AddressOf OnSelectedTimeSlotsCollectionChanged
        End If
        RefreshChildren()
        RemoveHandler SelectedTimeSlots.CollectionChanged, AddressOf OnSelectedTimeSlotsCollectionChanged
        AddHandler SelectedTimeSlots.CollectionChanged, AddressOf OnSelectedTimeSlotsCollectionChanged
    End Sub
    ''' <summary>
    ''' Maps each collection action to the matching child update, so the canvas is not rebuilt on
    ''' every change.
    ''' </summary>
    Public Sub OnSelectedTimeSlotsCollectionChanged(Sender As Object, e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)
        Select Case e.Action
            Case Specialized.NotifyCollectionChangedAction.Add

                For Each EventItem As ICalendarEvent In e.NewItems
                    AddChild(EventItem)
                Next

            Case Specialized.NotifyCollectionChangedAction.Remove

                For Each EventItem As ICalendarEvent In e.OldItems
                    RemoveChild(EventItem)
                Next

            ' Old and new items are paired by index. Each old event is compared with the comparer
            ' set, and every slot showing it is pointed at the new event without being recreated.
            Case Specialized.NotifyCollectionChangedAction.Replace

                Dim EventToModify As ICalendarEvent

                For i As Integer = 0 To e.NewItems.Count - 1
                    EventToModify = DirectCast(e.OldItems(i), ICalendarEvent)
                    EventToModify.EqualityComparerToUse = New MasterCalendarEqualityCompare.CompareAddedCalendarEvent
                    For Each ChildToModify In From _Element As CalendarSelectedAppointmentSlot In Children.OfType(Of CalendarSelectedAppointmentSlot)() Where EventToModify.Equals(_Element.EventItem)
                        ChildToModify.EventItem = DirectCast(e.NewItems(i), ICalendarEvent)
                    Next
                Next

            Case Specialized.NotifyCollectionChangedAction.Reset
                RefreshChildren()

            ' Move changes nothing here, and other actions are ignored.
            Case Specialized.NotifyCollectionChangedAction.Move
            Case Else

        End Select

    End Sub

    ''' <summary>
    ''' Every slot and gripper that enters Children gets its bindings here, so both AddChild and RefreshChildren
    ''' are covered.
    ''' </summary>
    Protected Overrides Sub OnVisualChildrenChanged(visualAdded As DependencyObject, visualRemoved As DependencyObject)
        ' Bindings are attached after the base handling, only for added visuals; removed visuals
        ' need no work here.
        MyBase.OnVisualChildrenChanged(visualAdded, visualRemoved)
        If visualAdded IsNot Nothing Then
            If TypeOf visualAdded Is CalendarSelectedAppointmentSlot Then
                CalendarSelectedAppointmentSlotAdded(DirectCast(visualAdded, CalendarSelectedAppointmentSlot))
            ElseIf TypeOf visualAdded Is CalendarSelectedTimeSlotGripper Then
                CalendarSelectedTimeSlotGripperAdded(DirectCast(visualAdded, CalendarSelectedTimeSlotGripper))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds only when Children is empty, so loading again after children already exist does not
    ''' duplicate slots.
    ''' </summary>
    Private Sub CalendarSelectedTimeSlotsPanel_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        If SelectedTimeSlots IsNot Nothing And Children.Count = 0 Then
            RefreshChildren()
        End If
    End Sub
    ''' <summary>
    ''' Slots follow the panel's sub type, actual size, cancel command and activation command, all
    ''' one way from the panel.
    ''' </summary>
    Public Sub CalendarSelectedAppointmentSlotAdded(Element As CalendarSelectedAppointmentSlot)
        Element.AddBindingDP(Me, EventSubTypeProperty, CalendarSelectedAppointmentSlot.EventSubTypeProperty, UpdateSourceTrigger.Default, Nothing, Nothing, BindingMode.OneWay, Nothing)
        Element.AddBindingDP(Me, FrameworkElement.ActualHeightProperty, CalendarSelectedAppointmentSlot.ParentHeightProperty, UpdateSourceTrigger.Default, Nothing, Nothing, BindingMode.OneWay, Nothing)
        Element.AddBindingDP(Me, FrameworkElement.ActualWidthProperty, CalendarSelectedAppointmentSlot.ParentWidthProperty, UpdateSourceTrigger.Default, Nothing, Nothing, BindingMode.OneWay, Nothing)
        Element.AddBinding(Me, "CancelSelectedEvent", CalendarSelectedAppointmentSlot.CancelProperty, UpdateSourceTrigger.Default, Nothing, Nothing, BindingMode.OneWay)
        Element.AddBindingDP(Me, SlotsActivatedProperty, CalendarSelectedAppointmentSlot.SlotsActivatedProperty, UpdateSourceTrigger.Default, Nothing, Nothing, BindingMode.OneWay, Nothing)
    End Sub
    ''' <summary>
    ''' Grippers get the size and the cancel command, but not the sub type or the activation
    ''' command.
    ''' </summary>
    Public Sub CalendarSelectedTimeSlotGripperAdded(Element As CalendarSelectedTimeSlotGripper)
        Element.AddBindingDP(Me, FrameworkElement.ActualHeightProperty, CalendarSelectedTimeSlotGripper.ParentHeightProperty, UpdateSourceTrigger.Default, Nothing, Nothing, BindingMode.OneWay, Nothing)
        Element.AddBindingDP(Me, FrameworkElement.ActualWidthProperty, CalendarSelectedTimeSlotGripper.ParentWidthProperty, UpdateSourceTrigger.Default, Nothing, Nothing, BindingMode.OneWay, Nothing)
        Element.AddBinding(Me, "CancelSelectedEvent", CalendarSelectedTimeSlotGripper.CancelProperty, UpdateSourceTrigger.Default, Nothing, Nothing, BindingMode.OneWay)
    End Sub
    ''' <summary>
    ''' True when some available slot holds the whole range: StartTime in [slot start, slot end) and
    ''' EndTime in (slot start, slot end]. With an available 9:00–10:00 slot, 9:30–10:00 is True,
    ''' 9:30–10:15 is False, and 10:00–10:30 is False because its start equals the slot end.
    ''' </summary>
    Public Function ValidateTimeSlot(StartTime As DateTime, EndTime As DateTime) As Boolean
        Return TimeSlots.Where(Function(d) d.SlotType.IsAvailable).Any(Function(_Slot) _Slot.StartTime <= StartTime AndAlso StartTime < _Slot.EndTime AndAlso _Slot.StartTime < EndTime AndAlso EndTime <= _Slot.EndTime)
    End Function
    ''' <summary>
    ''' Clearing removes grippers as well as slots. Each re-added slot is bound again through
    ''' OnVisualChildrenChanged.
    ''' </summary>
    Public Sub RefreshChildren()
        Children.Clear()
        For Each EventData As ICalendarEvent In SelectedTimeSlots
            AddChild(EventData)
        Next
    End Sub
    Public Sub AddChild(EventData As ICalendarEvent)
        Dim Element As New CalendarSelectedAppointmentSlot With {.EventItem = EventData}
        Children.Add(Element)
    End Sub
    ''' <summary>
    ''' Removes every slot whose event matches under the comparer, together with its gripper. ToList
    ''' takes the matches first, so Children is not changed while the query is still enumerating it.
    ''' </summary>
    Public Sub RemoveChild(EventData As ICalendarEvent)
        EventData.EqualityComparerToUse = New MasterCalendarEqualityCompare.CompareAddedCalendarEvent
        Dim SelectedAppointments As List(Of CalendarSelectedAppointmentSlot) = (From _Element As CalendarSelectedAppointmentSlot In Children.OfType(Of CalendarSelectedAppointmentSlot)() Where EventData.Equals(_Element.EventItem)).ToList
        For Each ChildToRemove As CalendarSelectedAppointmentSlot In SelectedAppointments
            Children.Remove(ChildToRemove.GripperControl)
            Children.Remove(ChildToRemove)
        Next
    End Sub

End Class
