Imports System.Configuration

Namespace Tormevo.ProxyService

    ''' <summary>
    ''' The server addresses the proxies call, read from the program's appSettings. The defaults
    ''' point at this machine, where the server stand-in listens.
    ''' </summary>
    Friend Module ServiceSettings

#Region "Constants"
        ''' <summary>appSettings key of the data server address.</summary>
        Public Const ServerAddressKey As String = "TormevoServerAddress"
        ''' <summary>appSettings key of the offline help server address.</summary>
        Public Const OfflineHelpServerAddressKey As String = "OfflineHelpServerURL"
        ''' <summary>Address used when the setting is absent: the server stand-in on this machine.</summary>
        Public Const DefaultServerAddress As String = "http://localhost:8790/"
#End Region

#Region "Methods"
        ''' <summary>
        ''' The data server address (setting TormevoServerAddress).
        ''' </summary>
        Public Function GetServerAddress() As Uri
            Return New Uri(WithSlash(If(ConfigurationManager.AppSettings(ServerAddressKey), DefaultServerAddress)))
        End Function

        ''' <summary>
        ''' The offline help server address (setting OfflineHelpServerURL), by default help/ on the data server.
        ''' </summary>
        Public Function GetOfflineHelpServerAddress() As Uri
            Dim setting As String = ConfigurationManager.AppSettings(OfflineHelpServerAddressKey)
            If String.IsNullOrEmpty(setting) Then Return New Uri(GetServerAddress(), "help/")
            Return New Uri(WithSlash(setting))
        End Function

        ''' <summary>
        ''' A base address must end with a slash, or relative names replace its last segment.
        ''' </summary>
        Private Function WithSlash(address As String) As String
            Return If(address.EndsWith("/"), address, address & "/")
        End Function
#End Region

    End Module

End Namespace
