Imports System.ComponentModel

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' An appointment or other event on a calendar.
    ''' </summary>
    Public Interface ICalendarEvent
        Inherits IDuration, INotifyPropertyChanged
        ''' <summary>
        ''' An empty or Nothing ID marks an event that has not been saved yet; CanModifyEvent reads
        ''' it that way.
        ''' </summary>
        Property ID As String
        Property Description As String
        Property EventSubType As CalendarEventSubType
        Property SlotType As ICalendarSlotType
        Property Group As CalendarGroup
        Property Resources As IList(Of CalendarResource)
        ''' <summary>When set, Equals asks it instead of comparing references.</summary>
        Property EqualityComparerToUse As IEqualityComparer(Of ICalendarEvent)
    End Interface

    ''' <summary>
    ''' An event as the calendars show it; Equals follows EqualityComparerToUse when one is set.
    ''' </summary>
    Public Class CalendarEvent
        Inherits NotifyPropertyChangedBase
        Implements ICalendarEvent

#Region "Fields"
        ''' <summary>
        ''' These backing fields let the StartTime and EndTime setters raise change notifications,
        ''' which the other properties do not.
        ''' </summary>
        Private m_StartTime As Date
        Private m_EndTime As Date
#End Region

#Region "Properties"
        Public Property ID As String Implements ICalendarEvent.ID
        Public Property Description As String Implements ICalendarEvent.Description
        Public Property EventSubType As CalendarEventSubType Implements ICalendarEvent.EventSubType
        Public Property SlotType As ICalendarSlotType Implements ICalendarEvent.SlotType
        Public Property Group As CalendarGroup Implements ICalendarEvent.Group
        Public Property Resources As IList(Of CalendarResource) Implements ICalendarEvent.Resources
        Public Property EqualityComparerToUse As IEqualityComparer(Of ICalendarEvent) Implements ICalendarEvent.EqualityComparerToUse
        ''' <summary>
        ''' Attendees starts as an empty list, so callers can add to it without first checking for
        ''' Nothing.
        ''' </summary>
        Public Property Attendees As IList(Of CalendarContact) = New List(Of CalendarContact)

        Public Property StartTime As Date Implements IDuration.StartTime
            Get
                Return m_StartTime
            End Get
            Set(value As Date)
                m_StartTime = value
                ' The notification is raised on every set, even when the value is the same.
                RaisePropertyChanged("StartTime")
            End Set
        End Property

        Public Property EndTime As Date Implements IDuration.EndTime
            Get
                Return m_EndTime
            End Get
            Set(value As Date)
                m_EndTime = value
                RaisePropertyChanged("EndTime")
            End Set
        End Property

        ''' <summary>A saved event can be changed until it has begun; a tentative one (no ID) always.</summary>
        Public Overridable ReadOnly Property CanModifyEvent As Boolean
            Get
                ' A tentative event with ID "" is always editable; a saved event with ID "A1" that
                ' starts at 9:00 stops being editable once the local clock reaches 9:00, since the
                ' comparison with Now is strict.
                Return String.IsNullOrEmpty(ID) OrElse StartTime > Now
            End Get
        End Property
#End Region

        Public Overrides Function Equals(obj As Object) As Boolean
            Dim other = TryCast(obj, ICalendarEvent)
            ' The comparer is asked only when obj is an ICalendarEvent; any other object,
            ' including Nothing, goes to MyBase.Equals.
            If EqualityComparerToUse IsNot Nothing AndAlso other IsNot Nothing Then Return EqualityComparerToUse.Equals(Me, other)
            Return MyBase.Equals(obj)
        End Function

        Public Overrides Function GetHashCode() As Integer
            ' The hash follows the same comparer as Equals so that hash-based collections agree
            ' with it; setting EqualityComparerToUse while the event is stored in a HashSet or
            ' dictionary changes its hash there.
            If EqualityComparerToUse IsNot Nothing Then Return EqualityComparerToUse.GetHashCode(Me)
            Return MyBase.GetHashCode()
        End Function

    End Class

    ''' <summary>
    ''' An appointment of a whole family.
    ''' </summary>
    Public Class FamilyAppointmentEvent
        Inherits CalendarEvent
    End Class

End Namespace
