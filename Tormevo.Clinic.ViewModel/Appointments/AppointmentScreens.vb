Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.ProxyService

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' Shared helpers of the appointment and clinic screens.
    ''' </summary>
    Public Module AppointmentScreens

        ''' <summary>True when the signed-in user holds a role that may change appointment settings.</summary>
        Public Function UserMayChangeAppointments() As Boolean
            If LoginVM.CurrentUser Is Nothing Then Return False
            Dim roles As String() = If(LoginVM.CurrentUser("Roles"), "").Split(";"c)
            Return roles.Any(Function(r) r.Trim() = "Administrator" OrElse r.Trim() = "Nutritionist")
        End Function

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
