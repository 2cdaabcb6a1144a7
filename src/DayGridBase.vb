' Builds the time slots of one calendar day as a WPF control and exposes them through SlotData for
' a template to display. Refresh runs on Loaded and whenever LogicalInterval changes. It clears
' SlotData and, if CalendarDayData is set, adds one TimeSlotData per interval starting at that
' day's Date. Refresh ignores calls made before the control is loaded. Changing CalendarDayData
' alone does not rebuild the slots unless a derived class overrides OnCalendarDayDataChanged.
' Derived classes can override UpdateSlot to shape each slot, and can call UpdateSlotedItem(s) to
' act on every slot that a duration overlaps.
Imports System.Windows
Imports System.Windows.Controls
Imports Tormevo.Framework

Public MustInherit Class DayGridBase
    Inherits Control

    ''' <summary>
    ''' Read once, when the type is first used, from application resources keyed by the TimeSlotData
    ''' type. TryCast yields Nothing if that resource is not a DataTemplate.
    ''' </summary>
    Private Shared m_SlotItemsTemplate As DataTemplate =
        TryCast(Application.Current.FindResource(GetType(TimeSlotData)), DataTemplate)

    Public Shared ReadOnly SlotItemsTemplateProperty As DependencyProperty =
        DependencyProperty.Register("SlotItemsTemplate",
                                    GetType(DataTemplate),
                                    GetType(DayGridBase),
                                    New PropertyMetadata(m_SlotItemsTemplate))
    Public Property SlotItemsTemplate As DataTemplate
        Get
            Return DirectCast(GetValue(SlotItemsTemplateProperty), DataTemplate)
        End Get
        Set(value As DataTemplate)
            SetValue(SlotItemsTemplateProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' The metadata default is Nothing, but the constructor gives each instance its own collection,
    ''' so instances never share one list.
    ''' </summary>
    Public Shared ReadOnly SlotDataProperty As DependencyProperty =
        DependencyProperty.Register("SlotData",
                                    GetType(IList(Of TimeSlotData)),
                                    GetType(DayGridBase),
                                    New PropertyMetadata(Nothing))

    Public Property SlotData As IList(Of TimeSlotData)
        Get
            Return DirectCast(GetValue(SlotDataProperty), IList(Of TimeSlotData))
        End Get
        Set(value As IList(Of TimeSlotData))
            SetValue(SlotDataProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Default height per slot is 23 device-independent units.
    ''' </summary>
    Public Shared ReadOnly SlotHeightProperty As DependencyProperty =
        DependencyProperty.Register("SlotHeight",
                                    GetType(Double),
                                    GetType(DayGridBase),
                                    New PropertyMetadata(23.0))

    Public Property SlotHeight As Double
        Get
            Return CDbl(GetValue(SlotHeightProperty))
        End Get
        Set(value As Double)
            SetValue(SlotHeightProperty, value)
        End Set
    End Property

    Public Shared ReadOnly HorizontalSlotWidthProperty As DependencyProperty =
        DependencyProperty.Register("HorizontalSlotWidth",
                                    GetType(GridLength),
                                    GetType(DayGridBase),
                                    New PropertyMetadata(New GridLength(30.0)))

    Public Property HorizontalSlotWidth As GridLength
        Get
            Return CType(GetValue(HorizontalSlotWidthProperty), GridLength)
        End Get
        Set(value As GridLength)
            SetValue(HorizontalSlotWidthProperty, value)
        End Set
    End Property


    ''' <summary>
    ''' The default of 30 minutes gives 1440 / 30 = 48 slots per day.
    ''' </summary>
    Public Shared ReadOnly LogicalIntervalProperty As DependencyProperty =
        DependencyProperty.Register("LogicalInterval",
                                    GetType(TimeSpan),
                                    GetType(DayGridBase),
                                    New FrameworkPropertyMetadata(New TimeSpan(0, 30, 0),
                                                                  AddressOf OnLogicalIntervalChanged))
    Public Property LogicalInterval As TimeSpan
        Get
            Return CType(GetValue(LogicalIntervalProperty), TimeSpan)
        End Get
        Set(value As TimeSpan)
            SetValue(LogicalIntervalProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CalendarDayDataProperty As DependencyProperty =
        DependencyProperty.Register("CalendarDayData",
                                    GetType(ViewModel.ICalendarDay),
                                    GetType(DayGridBase),
                                    New PropertyMetadata(Nothing,
                                                         AddressOf OnCalendarDayDataChanged))

    Public Property CalendarDayData As ViewModel.ICalendarDay
        Get
            Return CType(GetValue(CalendarDayDataProperty), ViewModel.ICalendarDay)
        End Get
        Set(value As ViewModel.ICalendarDay)
            SetValue(CalendarDayDataProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Forwards to the instance override. TryCast silently skips objects that are not a
    ''' DayGridBase.
    ''' </summary>
    Public Shared Sub OnCalendarDayDataChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim DayGridBase As DayGridBase = TryCast(d, DayGridBase)
        If DayGridBase IsNot Nothing Then
            DayGridBase.OnCalendarDayDataChanged(e)
        End If
    End Sub
    Public Shared Sub OnLogicalIntervalChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        CType(d, DayGridBase).OnLogicalIntervalChanged(CType(e.NewValue, TimeSpan))
    End Sub
    ''' <summary>
    ''' The base does nothing and does not rebuild the slots. Override this to react to a new day.
    ''' </summary>
    Public Overridable Sub OnCalendarDayDataChanged(e As DependencyPropertyChangedEventArgs)

    End Sub

    ''' <summary>
    ''' An override that does not call the base skips the slot rebuild.
    ''' </summary>
    Public Overridable Sub OnLogicalIntervalChanged(Value As TimeSpan)

        Refresh()
    End Sub

    ''' <summary>
    ''' Refresh exits while IsLoaded is False, so this handler applies any property values that were
    ''' set before loading.
    ''' </summary>
    Protected Overridable Sub Control_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Refresh()
    End Sub

    Public Sub New()
        SlotData = New ThreadSafeObservableCollection(Of TimeSlotData)
    End Sub

    Public Overridable Sub Refresh()
        If Not IsLoaded Then
            Exit Sub
        End If

        UpdateTimeSlots()
        Dim o = (From x In SlotData Order By x.StartTime)
    End Sub

    Private Sub UpdateTimeSlots()

        ' Clearing first means a missing day leaves SlotData empty rather than holding stale
        ' slots.
        SlotData.Clear()

        If CalendarDayData Is Nothing Then
            Exit Sub
        End If

        Dim IntervalMinutes As Integer = CInt(Math.Floor(LogicalInterval.TotalMinutes))
        Dim CurrentDateTime As Date = CalendarDayData.Date


        ' For a 45-minute interval this gives 1440 / 45 = 32 slots. For 7 minutes it gives
        ' Floor(205.7) = 205 slots, the last ending at 23:55, so the remainder of the day gets no
        ' slot.
        Dim LogicalDivisionCount As Integer = GetLogicalDivisionsCount(LogicalInterval)

        ' Each slot starts where the previous one ended, so the slots are contiguous.
        For Index As Integer = 0 To LogicalDivisionCount - 1
            UpdateSlot(CurrentDateTime)

            CurrentDateTime = CurrentDateTime.Add(LogicalInterval)
        Next

    End Sub
    ''' <summary>
    ''' Overridable hook for creating a slot. An override must add its item to SlotData itself, or
    ''' that slot is missing.
    ''' </summary>
    Protected Overridable Sub UpdateSlot(SlotTime As Date)
        Dim Item As New TimeSlotData
        Item.StartTime = SlotTime
        Item.EndTime = SlotTime.Add(LogicalInterval)

        SlotData.Add(Item)
    End Sub


    ''' <summary>
    ''' Matches slots that overlap the duration: either the duration starts inside the slot's
    ''' half-open range [StartTime, EndTime), or it starts at or before the slot and ends after the
    ''' slot's start. With 30-minute slots, a duration from 09:15 to 10:00 matches the 09:00 slot
    ''' (it starts inside) and the 09:30 slot (it covers that slot's start), but not the 10:00 slot.
    ''' Actions is invoked in parallel in no fixed order, so it must cope with concurrent calls.
    ''' </summary>
    Protected Sub UpdateSlotedItem(Of T As ViewModel.IDuration)(DurationalDataItem As T,
                                                         Actions As Action(Of TimeSlotData, T))

        Parallel.ForEach((From Item In SlotData.AsParallel() Where
                          (DurationalDataItem.StartTime >= Item.StartTime AndAlso DurationalDataItem.StartTime < Item.EndTime) Or
                          (DurationalDataItem.StartTime <= Item.StartTime AndAlso DurationalDataItem.EndTime > Item.StartTime)),
                         Sub(Item)
                             Actions.Invoke(Item, DurationalDataItem)
                         End Sub)
    End Sub

    Protected Sub UpdateSlotedItems(Of T As ViewModel.IDuration)(Durations As IEnumerable(Of T),
                                                     Actions As Action(Of TimeSlotData, T))

        ' Durations are processed one after another. Only the slots of a single duration are
        ' visited in parallel.
        For Each Duration As T In Durations
            UpdateSlotedItem(Of T)(Duration, Actions)
        Next
    End Sub

    ''' <summary>
    ''' Shared, so callers can size a day without an instance. Floor drops any partial last
    ''' interval, and an interval longer than a day gives 0 slots.
    ''' </summary>
    Public Shared Function GetLogicalDivisionsCount(LogicalInterval As TimeSpan) As Integer
        Dim LogicalDivisionCount As Integer = CInt(Math.Floor(24.0 * 60.0 / LogicalInterval.TotalMinutes))
        Return LogicalDivisionCount
    End Function
End Class
