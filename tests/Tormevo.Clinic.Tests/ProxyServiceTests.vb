Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy
Imports Tormevo.ServerStandIn
Imports Xunit

''' <summary>
''' Starts the server stand-in on a free loopback port with a data file of its own.
''' </summary>
Public Class StandInServerFixture
    Implements IDisposable

    ''' <summary>
    ''' Each fixture instance writes its own temporary data file, so class fixtures do not share
    ''' data.
    ''' </summary>
    Private ReadOnly m_DataFile As String = Path.GetTempFileName()
    Private ReadOnly m_Server As StandInServer

    Public ReadOnly Property Facade As DataFacadeProxy

    Public Sub New()
        ' The default data holds a comment line starting with "#", two State rows and one user
        ' line.
        Me.New({"# test data", "State|MN|Minnesota", "State|WI|Wisconsin", "User|clerk|secret|Clinic Clerk|Clerk"})
    End Sub

    ''' <summary>A server whose data file holds the given lines (list|code|description).</summary>
    Protected Sub New(dataLines As String())
        ' The file must exist before the server is built, because the server is given only its
        ' path.
        File.WriteAllLines(m_DataFile, dataLines)
        m_Server = New StandInServer(m_DataFile)
        Dim port As Integer = FreePort()
        m_Server.Start(port)
        Facade = New DataFacadeProxy(New Uri(String.Format("http://localhost:{0}/", port)))
    End Sub

    ''' <summary>
    ''' Binding to port 0 lets the operating system pick a free loopback port; the probe is stopped
    ''' right away so the server can bind that port.
    ''' </summary>
    Public Shared Function FreePort() As Integer
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port As Integer = DirectCast(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Return port
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Server.Dispose()
        File.Delete(m_DataFile)
    End Sub

End Class

''' <summary>
''' The fixture, and so the server and its saved records, is shared by the tests of this class.
''' </summary>
Public Class ProxyServiceTests
    Implements IClassFixture(Of StandInServerFixture)

    Private ReadOnly m_Facade As DataFacadeProxy

    Public Sub New(fixture As StandInServerFixture)
        m_Facade = fixture.Facade
    End Sub

    <Fact>
    Public Sub SaveThenSearchFindsTheSavedRecord()
        Dim participant As New DataRecord()
        participant("LastName") = "Lindqvist"
        participant("FirstName") = "Anna"
        Dim saved As DataRecord = m_Facade.Save("Participant", participant)

        ' "lind*" finds last names starting with "lind" in any case, and "anna" matches "Anna";
        ' both criteria must hold for a record to be found.
        Dim found = m_Facade.Search("Participant", New Dictionary(Of String, String) From {{"LastName", "lind*"}, {"FirstName", "anna"}})

        Assert.Equal(saved.Id, Assert.Single(found).Id)
        Assert.Equal("Lindqvist", found(0)("LastName"))
    End Sub

    <Fact>
    Public Sub ReferenceListComesFromTheDataFile()
        Dim states = m_Facade.GetReferenceList("State")

        ' The list keeps the data file's order and leaves out the "#" line, giving MN then WI.
        Assert.Equal({"MN|Minnesota", "WI|Wisconsin"}, states.Select(Function(s) s.Code & "|" & s.Description))
    End Sub

End Class
