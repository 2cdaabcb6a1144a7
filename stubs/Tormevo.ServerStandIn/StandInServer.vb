' Stand-in for the data server behind Tormevo.ProxyService (which can't be had): serves the
' proxies' operations over HTTP on this machine's loopback (localhost), keeps saved records in memory, answers searches
' from them, and reads reference lists, versions, sign-in users and the records it starts with from a plain data file; a GET gets a file beside the data file (the spelling dictionaries, the help pages, the referral contact map page).
Imports System.IO
Imports System.Net
Imports System.Runtime.Serialization
Imports System.Threading
Imports Tormevo.ProxyService

''' <summary>
''' The server stand-in. Data file lines are "list|code|description" (# starts a comment);
''' the lists ApplicationVersion (code), DatabaseVersion (number|version) and
''' User (name|password|full name|roles|clinic) feed the versioning and sign-in operations.
''' A line "Record|entity|Id=1|Field=Value|..." is a record the stand-in holds from the start.
''' </summary>
Public Class StandInServer
    Implements IDisposable

#Region "Fields"
    Private Const UserList As String = "User"
    Private Const RecordLine As String = "Record"

    Private ReadOnly m_Lists As New Dictionary(Of String, List(Of String()))(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly m_Records As New Dictionary(Of String, List(Of DataRecord))(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly m_Listener As New HttpListener()
    Private ReadOnly m_FilesFolder As String
    Private m_LastId As Integer
#End Region

#Region "Constructors"
    ''' <summary>
    ''' Reads the data file: its lists and the records it starts with.
    ''' </summary>
    Public Sub New(dataFile As String)
        m_FilesFolder = Path.GetDirectoryName(Path.GetFullPath(dataFile))
        For Each line As String In File.ReadAllLines(dataFile)
            If line.Trim().Length = 0 OrElse line.TrimStart().StartsWith("#") Then Continue For
            Dim parts As String() = line.Split("|"c).Select(Function(p) p.Trim()).ToArray()
            If parts(0) = RecordLine Then
                ' Ids saved later follow the largest numeric id of the file.
                Dim record As New DataRecord With {.Fields = parts.Skip(2).ToDictionary(Function(f) f.Split("="c)(0), Function(f) f.Substring(f.IndexOf("="c) + 1))}
                record.Id = record("Id")
                record.Fields.Remove("Id")
                Dim number As Integer
                If Integer.TryParse(record.Id, number) Then m_LastId = Math.Max(m_LastId, number)
                Save(parts(1), record)
                Continue For
            End If
            GetList(parts(0)).Add(parts.Skip(1).ToArray())
        Next
    End Sub
#End Region

#Region "Methods"
    ''' <summary>
    ''' Starts answering on http://localhost:port/ (loopback only; on Windows a localhost
    ''' prefix needs no URL reservation, and HTTP.sys answers only the host names registered).
    ''' </summary>
    Public Sub Start(port As Integer)
        m_Listener.Prefixes.Add(String.Format("http://localhost:{0}/", port))
        m_Listener.Start()
        Dim worker As New Thread(AddressOf Serve) With {.IsBackground = True}
        worker.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Listener.Close()
    End Sub

    ''' <summary>
    ''' Answers one request after another until the listener closes.
    ''' </summary>
    Private Sub Serve()
        While m_Listener.IsListening
            Dim context As HttpListenerContext
            Try
                context = m_Listener.GetContext()
            Catch ex As Exception When Not m_Listener.IsListening
                Return
            End Try
            Answer(context)
        End While
    End Sub

    Private Sub Answer(context As HttpListenerContext)
        If context.Request.HttpMethod = "GET" Then
            ServeFile(context)
            Return
        End If
        Dim response As New ServiceResponse()
        Try
            Dim reader As New DataContractSerializer(GetType(ServiceRequest))
            Dim request = DirectCast(reader.ReadObject(context.Request.InputStream), ServiceRequest)
            response = Dispatch(context.Request.Url.AbsolutePath.Trim("/"c), request)
        Catch ex As Exception
            response.Fault = ex.Message
        End Try
        Dim body As New MemoryStream()
        Dim writer As New DataContractSerializer(GetType(ServiceResponse))
        writer.WriteObject(body, response)
        context.Response.ContentType = "text/xml; charset=utf-8"
        context.Response.ContentLength64 = body.Length
        context.Response.OutputStream.Write(body.ToArray(), 0, CInt(body.Length))
        context.Response.Close()
    End Sub

    ''' <summary>
    ''' Answers a GET with the file of that path beside the data file (e.g. the spelling
    ''' dictionaries in dictionaries/, the help pages in help/) and its Last-Modified date; 404 when there is none.
    ''' </summary>
    Private Sub ServeFile(context As HttpListenerContext)
        Dim filePath As String = Path.Combine(m_FilesFolder, Uri.UnescapeDataString(context.Request.Url.AbsolutePath.TrimStart("/"c)))
        If File.Exists(filePath) Then
            Dim body As Byte() = File.ReadAllBytes(filePath)
            context.Response.AddHeader("Last-Modified", File.GetLastWriteTimeUtc(filePath).ToString("R"))
            If filePath.EndsWith(".htm", StringComparison.OrdinalIgnoreCase) Then context.Response.ContentType = "text/html; charset=utf-8"
            context.Response.ContentLength64 = body.Length
            context.Response.OutputStream.Write(body, 0, body.Length)
        Else
            context.Response.StatusCode = 404
        End If
        context.Response.Close()
    End Sub

    Private Function Dispatch(operation As String, request As ServiceRequest) As ServiceResponse
        Dim response As New ServiceResponse()
        Select Case operation
            Case "SignIn"
                response.Records = SignIn(request.Name, request.Password)
            Case "ChangePassword"
                response.Records = ChangePassword(request.Name, request.Password, request.Record("NewPassword"))
            Case "GetReferenceList"
                If String.Equals(request.Name, UserList, StringComparison.OrdinalIgnoreCase) Then Throw New InvalidOperationException("The user list is not a reference list.")
                response.Items = GetList(request.Name).Select(Function(row) New ReferenceItem With {.Code = row(0), .Description = If(row.Length > 1, row(1), "")}).ToList()
            Case "Search"
                response.Records = GetRecords(request.Name).Where(Function(record) Matches(record, request.Criteria)).ToList()
            Case "Save"
                response.Records.Add(Save(request.Name, request.Record))
            Case "GetRecord"
                response.Records = GetRecords(request.Name).Where(Function(record) record.Id = request.Id).ToList()
            Case "GetStateApplicationVersion"
                response.Text = GetList("ApplicationVersion").Select(Function(row) row(0)).LastOrDefault()
            Case "GetStateDatabaseVersion"
                response.Versions = GetList("DatabaseVersion").ToDictionary(Function(row) CInt(row(0)), Function(row) row(1))
            Case Else
                Throw New NotSupportedException("The server has no operation " & operation & ".")
        End Select
        Return response
    End Function

    ''' <summary>
    ''' The user's record when name and password are a User line of the data file, else none.
    ''' </summary>
    Private Function SignIn(userName As String, password As String) As List(Of DataRecord)
        Return GetList(UserList).
            Where(Function(row) String.Equals(row(0), userName, StringComparison.OrdinalIgnoreCase) AndAlso row(1) = password).
            Select(Function(row)
                       Dim user As New DataRecord With {.Id = row(0)}
                       user("UserName") = row(0)
                       user("FullName") = If(row.Length > 2, row(2), row(0))
                       user("Roles") = If(row.Length > 3, row(3), "")
                       user("ClinicId") = If(row.Length > 4, row(4), "")
                       Return user
                   End Function).Take(1).ToList()
    End Function

    ''' <summary>
    ''' Gives the user the new password when the current one is right; the user's record, else none.
    ''' </summary>
    Private Function ChangePassword(userName As String, password As String, newPassword As String) As List(Of DataRecord)
        Dim user As List(Of DataRecord) = SignIn(userName, password)
        If user.Count > 0 Then GetList(UserList).First(Function(row) String.Equals(row(0), userName, StringComparison.OrdinalIgnoreCase) AndAlso row(1) = password)(1) = newPassword
        Return user
    End Function

    ''' <summary>
    ''' Keeps the record, replacing the one with its id where it stands; a record without id gets a new one.
    ''' </summary>
    Private Function Save(entity As String, record As DataRecord) As DataRecord
        Dim records As List(Of DataRecord) = GetRecords(entity)
        If String.IsNullOrEmpty(record.Id) Then
            m_LastId += 1
            record.Id = m_LastId.ToString()
        End If
        Dim index As Integer = records.FindIndex(Function(saved) saved.Id = record.Id)
        If index < 0 Then records.Add(record) Else records(index) = record
        Return record
    End Function

    ''' <summary>
    ''' True when every criterion with a value matches the record's field ignoring case; a
    ''' criterion ending with * matches the start of the field.
    ''' </summary>
    Private Shared Function Matches(record As DataRecord, criteria As Dictionary(Of String, String)) As Boolean
        If criteria Is Nothing Then Return True
        For Each criterion In criteria.Where(Function(c) Not String.IsNullOrEmpty(c.Value))
            Dim value As String = If(record(criterion.Key), "")
            Dim matched As Boolean = If(criterion.Value.EndsWith("*"),
                value.StartsWith(criterion.Value.TrimEnd("*"c), StringComparison.OrdinalIgnoreCase),
                String.Equals(value, criterion.Value, StringComparison.OrdinalIgnoreCase))
            If Not matched Then Return False
        Next
        Return True
    End Function

    Private Function GetList(listName As String) As List(Of String())
        If Not m_Lists.ContainsKey(listName) Then m_Lists(listName) = New List(Of String())
        Return m_Lists(listName)
    End Function

    Private Function GetRecords(entity As String) As List(Of DataRecord)
        If Not m_Records.ContainsKey(entity) Then m_Records(entity) = New List(Of DataRecord)
        Return m_Records(entity)
    End Function
#End Region

End Class
