Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' Shared helpers of the appointment and clinic screens.
    ''' </summary>
    Public Module AppointmentScreens

        ''' <summary>Search criteria from name/value pairs.</summary>
        Public Function Criteria(ParamArray pairs As String()) As Dictionary(Of String, String)
            Dim result As New Dictionary(Of String, String)
            For i As Integer = 0 To pairs.Length - 2 Step 2
                result(pairs(i)) = pairs(i + 1)
            Next
            Return result
        End Function

    End Module

End Namespace
