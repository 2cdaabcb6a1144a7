Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' Something that takes up a span of time: an appointment, a slot, a blocked time.
    ''' </summary>
    Public Interface IDuration
        Property StartTime As Date
        Property EndTime As Date
    End Interface

End Namespace
