' Appends each message published to the BindingErrorEvent as one comma-terminated line of a text
' file, by default on the user's desktop. All state is shared: constructing an instance turns
' IsActive on, which subscribes the shared handler, and turning it off unsubscribes it. Each write
' reads the whole file and rewrites it with the new line at the end.
Imports System.Text
Imports System.IO
Imports System.Windows
Imports Tormevo.Clinic.ViewModel
Imports Tormevo.Clinic.ViewModel.FloatingWindowEvents
Imports System.Windows.Threading

''' <summary>
''' Subscribes to Composite FloatingWindowEvents.BindingErrorEvent (CompositePresentationEvent(Of String))
''' Data published to the event appends to a text file
''' </summary>
''' <remarks>To write data to the output file, publish to FloatingWindowEvents.BindingErrorEvent</remarks>
Public Class BindingErrorTextAndCSVWriter
    ''' <summary>
    ''' FilePath joins this folder and FileName without adding a separator, so any value set here
    ''' must end with one.
    ''' </summary>
    Private Shared m_FileLocation As String = Environment.GetFolderPath(Environment.SpecialFolder.Desktop) & "\"
    Private Shared m_FileName As String = "BindingErrorsOutput.txt"
    Private Shared m_IsActive As Boolean = False

    ''' <summary>
    ''' Because IsActive is shared and only reacts to a change, building a second instance
    ''' subscribes nothing more.
    ''' </summary>
    Sub New
        IsActive = True
    End Sub

    ''' <summary>
    ''' Determines if this class will be listening for events
    ''' </summary>
    Public Shared Property IsActive() As Boolean
        Get
            Return m_IsActive
        End Get
        Set(ByVal value As Boolean)
            ' Acting only on a change keeps the handler from being subscribed twice or
            ' unsubscribed when not subscribed.
            If value <> m_IsActive Then
                m_IsActive = value
                If value = True Then
                    EventAggregatorservice.EventService.GetEvent(Of BindingErrorEvent)().Subscribe(AddressOf OnBindingErrorEvent)
                Else
                    EventAggregatorservice.EventService.GetEvent(Of BindingErrorEvent)().Unsubscribe(AddressOf OnBindingErrorEvent)
                End If
            End If
        End Set
    End Property

#Region " File properties "
    Public Shared Property FileLocation() As String
        Get
            Return m_FileLocation
        End Get
        Set(ByVal value As String)
            m_FileLocation = value
        End Set
    End Property

    Public Shared Property FileName() As String
        Get
            Return m_FileName
        End Get
        Set(ByVal value As String)
            m_FileName = value
        End Set
    End Property

    Public Shared ReadOnly Property FilePath() As String
        Get
            Return FileLocation & FileName
        End Get
    End Property
#End Region

    Public Shared Sub OnBindingErrorEvent(ByVal ErrorData As String)
        WriteCS(ErrorData)
    End Sub

    Public Shared Sub Write(ByVal value As String)
        Dim stringBuilder As New StringBuilder

        ' An empty file is created first so the StreamReader below always has a file to open.
        If Not File.Exists(FilePath) Then
            Using fs As Stream = File.Create(FilePath)
            End Using
        End If

        Dim fileContent As IList(Of String) = New List(Of String)()

        ' The full file is loaded line by line, so the cost of each call grows with the file's
        ' size.
        Using reader As StreamReader = New StreamReader(FilePath)
            While Not reader.EndOfStream
                fileContent.Add(reader.ReadLine())
            End While
        End Using

        fileContent.Add(value)

        For Each item In fileContent
            stringBuilder.AppendLine(item)
        Next

        ' StreamWriter overwrites the file, so old lines survive only because they were read back
        ' above.
        Using writer As StreamWriter = New StreamWriter(FilePath)
            writer.Write(stringBuilder.ToString())
        End Using
    End Sub

    ''' <summary>
    ''' Each value is followed by a comma, including the last: WriteCS("a", 5) writes the line
    ''' "a,5,". Every value must be non-Nothing, since ToString is called on it.
    ''' </summary>
    Public Shared Sub WriteCS(ByVal ParamArray Values() As Object)
        Dim Sb As New StringBuilder
        For Each Val As Object In Values
            Sb.Append(Val.ToString)
            Sb.Append(",")
        Next
        Write(Sb.ToString)
    End Sub
End Class
