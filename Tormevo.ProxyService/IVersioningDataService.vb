Imports System.ServiceModel

Namespace Tormevo.ProxyService

    ''' <summary>
    ''' The versioning service: the application version and the database versions of a server.
    ''' The Shell asks the data server through DataServicesFactory and a hub's IIS service through WCF.
    ''' </summary>
    <ServiceContract>
    Public Interface IVersioningDataService

        <OperationContract>
        Function GetStateApplicationVersion() As String

        ''' <summary>The database versions by number.</summary>
        <OperationContract>
        Function GetStateDatabaseVersion() As Dictionary(Of Integer, String)

    End Interface

End Namespace

Namespace Tormevo.ProxyService.VersioningDataService

    ''' <summary>
    ''' WCF client of a hub's versioning service; the binding comes from the app.config endpoint
    ''' named by the caller.
    ''' </summary>
    Public Class VersioningDataServiceClient
        Inherits ClientBase(Of IVersioningDataService)

        Public Sub New(endpointConfigurationName As String, remoteAddress As String)
            MyBase.New(endpointConfigurationName, New EndpointAddress(remoteAddress))
        End Sub

    End Class

End Namespace
