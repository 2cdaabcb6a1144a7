Imports System.ComponentModel
Imports Tormevo.Framework

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' One day of one group's calendar: its slots, blocked times and events.
    ''' </summary>
    Public Interface ICalendarDay
        Inherits INotifyPropertyChanged
        Property [Date] As Date
        ReadOnly Property IsBlockedDay As Boolean
        Property Group As CalendarGroup
        ReadOnly Property TimeSlots As IEnumerable(Of TimeSlot)
        ReadOnly Property AvailableTimeSlots As IEnumerable(Of TimeSlot)
        ReadOnly Property BlockedTimes As IEnumerable(Of BlockedTime)
        ReadOnly Property EventSubTypes As IEnumerable(Of CalendarEventSubType)
        ReadOnly Property Events As ThreadSafeObservableCollection(Of CalendarEvent)
        Sub RaisePropertyChanged(Optional propertyName As String = "")
    End Interface

    ''' <summary>A day of a resource's (staff member's, room's) calendar.</summary>
    Public Interface IResourceDay
        Inherits ICalendarDay
        Property Resource As CalendarResource
    End Interface

    ''' <summary>
    ''' What the month view shows of one day of a group; tells when its items change.
    ''' </summary>
    Public Interface ICalendarSummary
        ReadOnly Property [Date] As Date
        ReadOnly Property Group As CalendarGroup
        Event ItemsChangedEvent()
    End Interface

    ''' <summary>
    ''' A day of a group: holds the slots and events loaded for it and sums them up for the month view.
    ''' </summary>
    Public Class CalendarDay
        Inherits NotifyPropertyChangedBase
        Implements IResourceDay, ICalendarSummary

#Region "Fields"
        Private ReadOnly m_TimeSlots As New List(Of TimeSlot)
        Private ReadOnly m_BlockedTimes As New List(Of BlockedTime)
        Private ReadOnly m_Events As New ThreadSafeObservableCollection(Of CalendarEvent)
#End Region

        Public Sub New()
            AddHandler m_Events.CollectionChanged, Sub(s, e) OnItemsChanged()
        End Sub

#Region "Properties"
        Public Property [Date] As Date Implements ICalendarDay.Date, ICalendarSummary.Date
        Public Property Group As CalendarGroup Implements ICalendarDay.Group, ICalendarSummary.Group
        Public Property Resource As CalendarResource Implements IResourceDay.Resource

        ''' <summary>A day with no slot that can be booked.</summary>
        Public ReadOnly Property IsBlockedDay As Boolean Implements ICalendarDay.IsBlockedDay
            Get
                Return Not AvailableTimeSlots.Any()
            End Get
        End Property

        Public ReadOnly Property TimeSlots As IEnumerable(Of TimeSlot) Implements ICalendarDay.TimeSlots
            Get
                Return m_TimeSlots
            End Get
        End Property

        Public ReadOnly Property AvailableTimeSlots As IEnumerable(Of TimeSlot) Implements ICalendarDay.AvailableTimeSlots
            Get
                Return m_TimeSlots.Where(Function(s) s.SlotType IsNot Nothing AndAlso s.SlotType.IsAvailable).ToList()
            End Get
        End Property

        Public ReadOnly Property BlockedTimes As IEnumerable(Of BlockedTime) Implements ICalendarDay.BlockedTimes
            Get
                Return m_BlockedTimes
            End Get
        End Property

        ''' <summary>The sub types that have slots this day, in order of ID.</summary>
        Public ReadOnly Property EventSubTypes As IEnumerable(Of CalendarEventSubType) Implements ICalendarDay.EventSubTypes
            Get
                Return m_TimeSlots.Where(Function(s) s.EventSubType IsNot Nothing).Select(Function(s) s.EventSubType).Distinct().OrderBy(Function(t) t.ID).ToList()
            End Get
        End Property

        Public ReadOnly Property Events As ThreadSafeObservableCollection(Of CalendarEvent) Implements ICalendarDay.Events
            Get
                Return m_Events
            End Get
        End Property

        ''' <summary>How many bookable slots are left (for the month view).</summary>
        Public ReadOnly Property AvailableCount As Integer
            Get
                Return AvailableTimeSlots.Count()
            End Get
        End Property
#End Region

#Region "Methods"
        Public Event ItemsChangedEvent() Implements ICalendarSummary.ItemsChangedEvent

        ''' <summary>Adds a loaded slot: a blocked one to BlockedTimes, the others to TimeSlots.</summary>
        Public Sub AddTimeSlot(slot As TimeSlot)
            If slot.SlotType.Name = AppointmentModule.TimeSlotType.BlockedTime.ToString() Then
                m_BlockedTimes.Add(New BlockedTime With {.StartTime = slot.StartTime, .EndTime = slot.EndTime, .SlotType = slot.SlotType})
            Else
                m_TimeSlots.Add(slot)
            End If
            OnItemsChanged()
        End Sub

        Private Sub OnItemsChanged()
            RaisePropertyChanged()
            RaiseEvent ItemsChangedEvent()
        End Sub

        Private Sub RaisePropertyChangedOfDay(Optional propertyName As String = "") Implements ICalendarDay.RaisePropertyChanged
            RaisePropertyChanged(propertyName)
        End Sub
#End Region

    End Class

End Namespace
