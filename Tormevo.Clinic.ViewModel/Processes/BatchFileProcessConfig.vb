Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' The batch file process settings; the view gives it the password typed, since a PasswordBox
    ''' does not bind. The view offers nothing else yet.
    ''' </summary>
    Public Class BatchFileProcessConfig
        Inherits ViewModelBase

        Public Property Password As String

    End Class

End Namespace
