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

        ''' <summary>
        ''' The address of a page that the data server serves (setting TormevoServerAddress).
        ''' </summary>
        Public Shared Function GetServerPageURI(page As String) As Uri
            Return New Uri(ServiceSettings.GetServerAddress(), page)
        End Function
#End Region

    End Class

End Namespace
