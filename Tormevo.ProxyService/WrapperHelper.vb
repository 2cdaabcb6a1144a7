Namespace Tormevo.ProxyService

    ''' <summary>
    ''' Addresses of the servers around the data services.
    ''' </summary>
    Public Class WrapperHelper

#Region "Methods"
        ''' <summary>
        ''' The address of a help page on the offline help server (setting OfflineHelpServerURL,
        ''' by default help/ on the data server).
        ''' </summary>
        Public Shared Function GetOfflineHelpServerURI(helpPage As String) As Uri
            Return New Uri(ServiceSettings.GetOfflineHelpServerAddress(), helpPage)
        End Function
#End Region

    End Class

End Namespace
