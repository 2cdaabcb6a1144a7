Namespace Tormevo.ProxyService.FacadeProxy

    ''' <summary>
    ''' The data server's versioning service: the versions this installation's server holds.
    ''' </summary>
    Public Class VersioningFacadeProxy
        Inherits DataServiceBase
        Implements IVersioningDataService

#Region "Methods"
        ''' <summary>
        ''' Sends an empty request to the GetStateApplicationVersion operation and returns the
        ''' answer's Text; when the server can't be reached or the operation fails, Invoke throws
        ''' instead of returning.
        ''' </summary>
        Public Function GetStateApplicationVersion() As String Implements IVersioningDataService.GetStateApplicationVersion
            Return Invoke("GetStateApplicationVersion", New ServiceRequest).Text
        End Function

        ''' <summary>
        ''' Takes the same path as GetStateApplicationVersion but reads Versions, the database
        ''' versions keyed by number.
        ''' </summary>
        Public Function GetStateDatabaseVersion() As Dictionary(Of Integer, String) Implements IVersioningDataService.GetStateDatabaseVersion
            Return Invoke("GetStateDatabaseVersion", New ServiceRequest).Versions
        End Function
#End Region

    End Class

End Namespace
