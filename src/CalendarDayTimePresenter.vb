' Divides one day into equal time slots of LogicalInterval length and keeps them in SlotData,
' which the constructor sets to a thread-safe observable collection. Refresh rebuilds the slots on
' Loaded and whenever LogicalInterval changes. Before load it does nothing, so earlier changes
' take effect at Loaded. Derived classes shape each slot through UpdateSlot and call
' UpdateSlotedItem or UpdateSlotedItems to act on every slot that a duration item overlaps.
Imports System.Windows
Imports System.Windows.Markup
Imports Tormevo.Clinic.ViewModel
Imports Tormevo.Framework

Public Class CalendarDayTimePresenter : Inherits System.Windows.Controls.Control
    ''' <summary>
    ''' Looked up once per type, keyed by the TimeSlotData type. FindResource throws if no such
    ''' application resource exists when the class is first used, and a resource that is not a
    ''' DataTemplate gives Nothing.
    ''' </summary>
    Shared m_SlotItemsTemplate As DataTemplate = TryCast(Application.Current.FindResource(GetType(TimeSlotData)), DataTemplate)
    Public Shared ReadOnly SlotItemsTemplateProperty As DependencyProperty = DependencyProperty.Register("SlotItemsTemplate", GetType(DataTemplate), GetType(CalendarDayTimePresenter), New PropertyMetadata(m_SlotItemsTemplate))
    Public Property SlotItemsTemplate() As DataTemplate
        Get
            Return GetValue(SlotItemsTemplateProperty)
        End Get
        Set(ByVal value As DataTemplate)
            SetValue(SlotItemsTemplateProperty, value)
        End Set
    End Property

    Public Shared ReadOnly SlotDataProperty As DependencyProperty = DependencyProperty.Register("SlotData",
                                                                                                GetType(IList(Of TimeSlotData)),
                                                                                                GetType(CalendarDayTimePresenter),
                                                                                                New PropertyMetadata(Nothing))

    Public Property SlotData() As IList(Of TimeSlotData)
        Get
            Return GetValue(SlotDataProperty)
        End Get
        Set(ByVal value As IList(Of TimeSlotData))
            SetValue(SlotDataProperty, value)
        End Set
    End Property

    Public Shared ReadOnly SlotHeightProperty As DependencyProperty = DependencyProperty.Register("SlotHeight", GetType(Double), GetType(CalendarDayTimePresenter), New PropertyMetadata(23.0))

    Public Property SlotHeight() As Double
        Get
            Return DirectCast(GetValue(SlotHeightProperty), Double)
        End Get
        Set(ByVal value As Double)
            SetValue(SlotHeightProperty, value)
        End Set
    End Property
    ''' <summary>
    ''' The default is 30 minutes, which gives 48 slots per day.
    ''' </summary>
    Public Shared ReadOnly LogicalIntervalProperty As DependencyProperty = DependencyProperty.Register("LogicalInterval",
                                                                                             GetType(TimeSpan),
                                                                                             GetType(CalendarDayTimePresenter),
                                                                                             New FrameworkPropertyMetadata(New TimeSpan(0, 30, 0),
                                                                                                                           AddressOf CalendarDayTimePresenter.OnLogicalIntervalChanged))

    Public Property LogicalInterval() As TimeSpan
        Get
            Return GetValue(LogicalIntervalProperty)
        End Get
        Set(ByVal value As TimeSpan)
            SetValue(LogicalIntervalProperty, value)
        End Set
    End Property
    Public Shared Sub OnLogicalIntervalChanged(ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        CType(d, CalendarDayTimePresenter).OnLogicalIntervalChanged(e.NewValue)
    End Sub



    Sub New()

        Me.SlotData = New ThreadSafeObservableCollection(Of TimeSlotData)

    End Sub
    Public Overridable Sub OnLogicalIntervalChanged(ByVal Value As TimeSpan)
        Me.Refresh()
    End Sub
    Protected Overridable Sub Control_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Me.Refresh()
    End Sub


    Public Overridable Sub Refresh()
        ' Before Loaded nothing is built; Control_Loaded calls Refresh again once the control is
        ' loaded.
        If Not Me.IsLoaded Then Return
        UpdateTimeSlots()
        ' OrderBy is stable, so slots with equal StartTime keep their order; the collection is
        ' then cleared and refilled in sorted order.
        Dim Sorted As List(Of TimeSlotData) = Me.SlotData.OrderBy(Function(x) x.StartTime).ToList()
        Me.SlotData.Clear()
        Sorted.ForEach(Sub(x) Me.SlotData.Add(x))
    End Sub

    Private Sub UpdateTimeSlots()
        Me.SlotData.Clear()
        ' Slots start from the value DayAtMidnight returns for the current moment. With 50
        ' minutes, 1440 / 50 = 28.8 floors to 28 slots, so the last slot ends 23h20m after the
        ' start and the rest of the day gets no slot.
        Dim ActualInterval As Integer = Math.Floor(Me.LogicalInterval.TotalMinutes),
             SlotTime As DateTime = Date.Now.DayAtMidnight(),
             MaxSlots As Integer = GetLogicalDivisionsCount(Me.LogicalInterval)

        For i As Integer = 0 To MaxSlots - 1
            UpdateSlot(SlotTime)
            SlotTime = SlotTime.Add(Me.LogicalInterval)
        Next
    End Sub

    ''' <summary>
    ''' Overridable hook called once per slot in time order; the base version adds a slot spanning
    ''' SlotTime to SlotTime plus LogicalInterval.
    ''' </summary>
    Protected Overridable Sub UpdateSlot(ByVal SlotTime As DateTime)
        Dim Slot As New TimeSlotData With {.StartTime = SlotTime,
                                           .EndTime = SlotTime.Add(Me.LogicalInterval)
                                           }
        Me.SlotData.Add(Slot)

    End Sub

    Protected Sub UpdateSlotedItem(Of T As {IDuration})(ByVal DurationalDataItem As T, _
                                                        ByVal Actions As Action(Of TimeSlotData, T))

        ' A slot matches when the item starts inside it (end excluded), or when the item starts no
        ' later than the slot and ends after the slot starts. For slot 9:00–9:30, an item at
        ' 8:45–9:10 matches by the second test, while 9:30–10:00 matches neither.
        Parallel.ForEach(Me.SlotData.AsParallel.Where(Function(Item As TimeSlotData)
                                                          Return (DurationalDataItem.StartTime >= Item.StartTime AndAlso DurationalDataItem.StartTime < Item.EndTime) _
                                          Or (DurationalDataItem.StartTime <= Item.StartTime AndAlso DurationalDataItem.EndTime > Item.StartTime)
                                                      End Function),
                        Sub(Item As TimeSlotData)

                            ' Runs on thread pool threads, possibly at the same time for different
                            ' slots, so Actions must tolerate parallel calls. Parallel.ForEach
                            ' returns only after every matching slot is done.
                            Actions.Invoke(Item, DurationalDataItem)

                        End Sub)


    End Sub
    Protected Sub UpdateSlotedItems(Of T As {IDuration})(ByVal Durations As IEnumerable(Of T), ByVal Actions As Action(Of TimeSlotData, T))
        ' Items are handled one after another; each item's parallel pass finishes before the next
        ' item begins.
        For Each DurationItem As T In Durations
            Me.UpdateSlotedItem(Of T)(DurationItem, Actions)
        Next
    End Sub

    Public Shared Function GetLogicalDivisionsCount(ByVal LogicalInterval As TimeSpan) As Integer
        ' Floors 1440 minutes over the interval: 30 gives 48 and 45 gives 32. A zero interval
        ' gives infinity, which cannot convert to Integer and throws; an interval longer than one
        ' day gives 0.
        Return Math.Floor((60 * 24) / LogicalInterval.TotalMinutes)
    End Function
End Class
