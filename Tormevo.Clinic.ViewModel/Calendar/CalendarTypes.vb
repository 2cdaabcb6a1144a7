Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' The kind of a time slot (available, full, blocked...) and which kind wins where slots overlap.
    ''' </summary>
    Public Interface ICalendarSlotType
        Property PrecedenceID As Integer
        Property IsAvailable As Boolean
        Property Name As String
    End Interface

    ''' <summary>
    ''' A slot type given by its values.
    ''' </summary>
    Public Class CalendarSlotTypeDefault
        Implements ICalendarSlotType
        Public Property PrecedenceID As Integer Implements ICalendarSlotType.PrecedenceID
        Public Property IsAvailable As Boolean Implements ICalendarSlotType.IsAvailable
        Public Property Name As String Implements ICalendarSlotType.Name
    End Class

    ''' <summary>
    ''' The slot kinds the server stores by name.
    ''' </summary>
    Public Module AppointmentModule
        Public Enum TimeSlotType
            BlockedTime = 0
            Available = 1
            Full = 2
            Pending = 3
            EventTime = 4
            Overbooking = 5
        End Enum

        ''' <summary>
        ''' The slot type of a stored name: only Available can be booked; a blocked time comes first,
        ''' then the others in the order of the enum.
        ''' </summary>
        Public Function GetSlotType(name As String) As ICalendarSlotType
            Dim kind As TimeSlotType
            If Not [Enum].TryParse(name, True, kind) Then kind = TimeSlotType.Full
            Return New CalendarSlotTypeDefault With {.Name = kind.ToString(), .IsAvailable = (kind = TimeSlotType.Available),
                                                     .PrecedenceID = If(kind = TimeSlotType.BlockedTime, 0, CInt(kind) + 1)}
        End Function
    End Module

    ''' <summary>
    ''' The kind of an appointment (certification, education...) and the lengths it may take, in minutes.
    ''' Two sub types are the same when their IDs are.
    ''' </summary>
    Public Class CalendarEventSubType
        Public Property ID As Integer
        Public Property Code As String
        Public Property Name As String
        Public Property DefaultTime As Integer = 30
        Public Property MinimumTime As Integer = 15
        Public Property MaximumTime As Integer = 120
        Public Property IncreamentalDuration As Integer = 15

        Public Overrides Function Equals(obj As Object) As Boolean
            Dim other = TryCast(obj, CalendarEventSubType)
            Return other IsNot Nothing AndAlso other.ID = ID
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return ID
        End Function

        Public Overrides Function ToString() As String
            Return Name
        End Function
    End Class

    Public Enum CalendarGroupType
        Clinic = 0
        Executive = 1
    End Enum

    Public Enum CalendarViewMode
        Day = 0
        Week = 1
        Month = 2
    End Enum

    ''' <summary>
    ''' What a calendar belongs to: a clinic (or an executive view over several). Equal by type and ID.
    ''' </summary>
    Public Class CalendarGroup
        Public Property ID As Integer
        Public Property Name As String
        Public Property GroupType As CalendarGroupType

        Public Shared Operator =(a As CalendarGroup, b As CalendarGroup) As Boolean
            If a Is Nothing OrElse b Is Nothing Then Return a Is b
            Return a.ID = b.ID AndAlso a.GroupType = b.GroupType
        End Operator

        Public Shared Operator <>(a As CalendarGroup, b As CalendarGroup) As Boolean
            Return Not a = b
        End Operator

        Public Overrides Function Equals(obj As Object) As Boolean
            Return TypeOf obj Is CalendarGroup AndAlso Me = CType(obj, CalendarGroup)
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return ID
        End Function
    End Class

    ''' <summary>
    ''' A person or room an appointment is held with. Equal by ID.
    ''' </summary>
    Public Class CalendarResource
        Public Property ID As Integer
        Public Property Name As String

        Public Overrides Function Equals(obj As Object) As Boolean
            Return TypeOf obj Is CalendarResource AndAlso CType(obj, CalendarResource).ID = ID
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return ID
        End Function
    End Class

    ''' <summary>An attendee of an event.</summary>
    Public Class CalendarContact
        Public Property FirstName As String
        Public Property LastName As String
    End Class

End Namespace
