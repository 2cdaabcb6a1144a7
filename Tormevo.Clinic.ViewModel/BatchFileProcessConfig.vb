Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' The batch file process configuration page: the password the batch file transfer signs in
    ''' with, typed into a password box.
    ''' </summary>
    Public Class BatchFileProcessConfig
        Inherits ViewModelBase

        Public Property Password As String

    End Class

End Namespace
