Imports System.IO
Imports System.Net
Imports System.Runtime.Serialization
Imports System.ServiceModel
Imports System.ServiceModel.Description

Namespace Tormevo.ProxyService

    ''' <summary>
    ''' Base of the service proxies: sends an operation to the data server over HTTP and reads its
    ''' answer, and gives the credentials that the WCF services expect.
    ''' </summary>
    Public Class DataServiceBase

#Region "Fields"
        ' The signed-in user, sent as credentials to the WCF services.
        Private Shared m_UserName As String = String.Empty
        Private Shared m_Password As String = String.Empty

        Private ReadOnly m_ServerAddress As Uri
#End Region

#Region "Constructors"
        ''' <summary>
        ''' A proxy for the server named by the TormevoServerAddress setting.
        ''' </summary>
        Public Sub New()
            Me.New(ServiceSettings.GetServerAddress())
        End Sub

        ''' <summary>
        ''' A proxy for the server at the given address.
        ''' </summary>
        Public Sub New(serverAddress As Uri)
            m_ServerAddress = serverAddress
        End Sub
#End Region

#Region "Properties"
        ''' <summary>The address of the server the proxy calls.</summary>
        Public ReadOnly Property ServerAddress As Uri
            Get
                Return m_ServerAddress
            End Get
        End Property
#End Region

#Region "Methods"
        ''' <summary>
        ''' Credentials for a WCF endpoint: the Windows account of this process, or else the name
        ''' and password of the user who signed in.
        ''' </summary>
        Public Function GetClientCredentials(useWindowsCredentials As Boolean) As ClientCredentials
            Dim credentials As New ClientCredentials()
            If useWindowsCredentials Then
                credentials.Windows.ClientCredential = CredentialCache.DefaultNetworkCredentials
            Else
                credentials.UserName.UserName = m_UserName
                credentials.UserName.Password = m_Password
            End If
            Return credentials
        End Function

        ''' <summary>
        ''' Keeps the signed-in user for GetClientCredentials.
        ''' </summary>
        Protected Shared Sub RememberUser(userName As String, password As String)
            m_UserName = userName
            m_Password = password
        End Sub

        ''' <summary>
        ''' Posts the request to the operation's address and returns the answer. A server that
        ''' can't be reached gives EndpointNotFoundException, as a WCF client does; an operation
        ''' that fails on the server gives FaultException with its message.
        ''' </summary>
        Protected Function Invoke(operation As String, request As ServiceRequest) As ServiceResponse
            Dim web As WebRequest = WebRequest.Create(New Uri(m_ServerAddress, operation))
            web.Method = "POST"
            web.ContentType = "text/xml; charset=utf-8"
            Dim response As ServiceResponse
            Try
                Using body As Stream = web.GetRequestStream()
                    Dim writer As New DataContractSerializer(GetType(ServiceRequest))
                    writer.WriteObject(body, request)
                End Using
                Using answer As WebResponse = web.GetResponse(), stream As Stream = answer.GetResponseStream()
                    response = DirectCast(New DataContractSerializer(GetType(ServiceResponse)).ReadObject(stream), ServiceResponse)
                End Using
            Catch ex As WebException When ex.Status = WebExceptionStatus.ConnectFailure OrElse
                                          ex.Status = WebExceptionStatus.NameResolutionFailure
                Throw New EndpointNotFoundException(String.Format("No server answers at {0}.", m_ServerAddress), ex)
            Catch ex As WebException
                Throw New CommunicationException(ex.Message, ex)
            End Try
            If Not String.IsNullOrEmpty(response.Fault) Then Throw New FaultException(response.Fault)
            Return response
        End Function
#End Region

    End Class

End Namespace
