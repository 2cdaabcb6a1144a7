Imports System.Configuration
Imports Tormevo.Clinic.ViewModel

Public Class DataSyncMain

    ''' <summary>
    ''' The kind of computer this is, from the ClientType setting; a clinic computer when it is unset.
    ''' </summary>
    Public Shared ReadOnly Property ClientType As ClientTypeEnum
        Get
            Dim value As ClientTypeEnum = ClientTypeEnum.ClinicComputer
            [Enum].TryParse(ConfigurationManager.AppSettings("ClientType"), True, value)
            Return value
        End Get
    End Property

End Class
