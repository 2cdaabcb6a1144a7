Imports System.Runtime.CompilerServices

Namespace Tormevo.Framework

    ''' <summary>
    ''' Date helpers of the calendars.
    ''' </summary>
    Public Module DateExtensions

        ''' <summary>The date at 00:00 of its day.</summary>
        <Extension()>
        Public Function DayAtMidnight(value As Date) As Date
            Return value.Date
        End Function

    End Module

End Namespace
