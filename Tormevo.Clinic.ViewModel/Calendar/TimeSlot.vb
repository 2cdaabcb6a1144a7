Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' A span of a clinic's day that can be booked (or not) for one appointment sub type.
    ''' </summary>
    Public Class TimeSlot
        Implements IDuration
        Public Property ID As String
        Public Property StartTime As Date Implements IDuration.StartTime
        Public Property EndTime As Date Implements IDuration.EndTime
        Public Property SlotType As ICalendarSlotType
        Public Property EventSubType As CalendarEventSubType

        ''' <summary>True when the span lies wholly inside this slot.</summary>
        Public Function Holds(span As IDuration) As Boolean
            Return span.StartTime >= StartTime AndAlso span.EndTime <= EndTime AndAlso span.StartTime < span.EndTime
        End Function
    End Class

    ''' <summary>
    ''' A span of a day in which nothing can be booked.
    ''' </summary>
    Public Class BlockedTime
        Implements IDuration
        Public Property StartTime As Date Implements IDuration.StartTime
        Public Property EndTime As Date Implements IDuration.EndTime
        Public Property SlotType As ICalendarSlotType = GetSlotType(TimeSlotType.BlockedTime.ToString())
    End Class

End Namespace
