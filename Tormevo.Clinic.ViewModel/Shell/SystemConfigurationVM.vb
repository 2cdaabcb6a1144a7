Imports Tormevo.ProxyService

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' The system configuration values of the data server, loaded once at start.
    ''' </summary>
    Public NotInheritable Class SystemConfigurationVM

        ''' <summary>The configuration values by name.</summary>
        Public Shared ReadOnly Property SystemConfigurations As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

        ''' <summary>
        ''' Loads the values from the server; an unreachable server throws EndpointNotFoundException.
        ''' </summary>
        Public Shared Sub LoadSystemConfigurations()
            Dim items As List(Of ReferenceItem) = DataServicesFactory.GetDataFacade().GetReferenceList("SystemConfiguration")
            SystemConfigurations.Clear()
            For Each item As ReferenceItem In items
                SystemConfigurations(item.Code) = item.Description
            Next
        End Sub

    End Class

End Namespace
