Imports Tormevo.ProxyService.FacadeProxy

Namespace Tormevo.ProxyService

    ''' <summary>
    ''' Gives the proxies of the data server named by the TormevoServerAddress setting.
    ''' </summary>
    Public Class DataServicesFactory

#Region "Methods"
        ''' <summary>
        ''' The data server's versioning service.
        ''' </summary>
        Public Shared Function GetVersioningDataservice() As IVersioningDataService
            Return New VersioningFacadeProxy()
        End Function

        ''' <summary>
        ''' The facade through which view models sign in, load, search and save their data.
        ''' </summary>
        Public Shared Function GetDataFacade() As DataFacadeProxy
            Return New DataFacadeProxy()
        End Function
#End Region

    End Class

End Namespace
