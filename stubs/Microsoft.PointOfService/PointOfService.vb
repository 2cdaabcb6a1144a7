' Stand-in for POS for .NET (Microsoft.PointOfService) and the barcode scanner service object it
' loads, which can't be had here. The explorer lists one scanner (service object HoneywellScanner).
' Its scans are the lines appended to a plain text file named by the appSettings key
' BarcodeScanFile (by default %TEMP%\TormevoScans.txt; a relative path is beside the program):
' while the scanner is open it reads the lines added since Open, twice a second on the thread that
' opened it, and each one (the label, symbology Unknown) raises DataEvent only while the scanner is
' claimed, enabled and has data events enabled, as POS for .NET requires; a file it can't read is a
' device error (ErrorEvent).
Imports System.Configuration
Imports System.IO
Imports System.Text

Namespace Microsoft.PointOfService

  Public Class PosControlException
    Inherits Exception

    Public Sub New(ByVal message As String)
      MyBase.New(message)
    End Sub
  End Class

  ''' <summary>A device known to the explorer: its type ("Scanner") and service object name.</summary>
  Public Class DeviceInfo
    Public ReadOnly Property Type As String
    Public ReadOnly Property ServiceObjectName As String

    Public Sub New(ByVal type As String, ByVal serviceObjectName As String)
      Me.Type = type
      Me.ServiceObjectName = serviceObjectName
    End Sub
  End Class

  Public Class DeviceCollection
    Inherits System.Collections.ObjectModel.Collection(Of DeviceInfo)
  End Class

  Public Class DeviceChangedEventArgs
    Inherits EventArgs

    Public ReadOnly Property Device As DeviceInfo

    Public Sub New(ByVal device As DeviceInfo)
      Me.Device = device
    End Sub
  End Class

  ''' <summary>A scan arrived; its label and symbology are on the scanner (ScanDataLabel, ScanDataType).</summary>
  Public Class DataEventArgs
    Inherits EventArgs
  End Class

  ''' <summary>The device failed.</summary>
  Public Class DeviceErrorEventArgs
    Inherits EventArgs
  End Class

  Public Delegate Sub DeviceChangedEventHandler(ByVal sender As Object, ByVal e As DeviceChangedEventArgs)
  Public Delegate Sub DataEventHandler(ByVal sender As Object, ByVal e As DataEventArgs)
  Public Delegate Sub DeviceErrorEventHandler(ByVal sender As Object, ByVal e As DeviceErrorEventArgs)

  ''' <summary>Finds devices and creates their service objects.</summary>
  Public Class PosExplorer

    Private ReadOnly m_Devices As New List(Of DeviceInfo) From {New DeviceInfo("Scanner", "HoneywellScanner")}

    ''' <summary>A device attached while the explorer runs; the stand-in's one scanner is there from the start.</summary>
    Public Event DeviceAddedEvent As DeviceChangedEventHandler

    Public Function GetDevices(ByVal type As String) As DeviceCollection
      Dim found As New DeviceCollection
      For Each device In m_Devices.Where(Function(d) String.Equals(d.Type, type, StringComparison.OrdinalIgnoreCase))
        found.Add(device)
      Next
      Return found
    End Function

    ''' <summary>A Scanner for a scanner device; no other device type has a service object here.</summary>
    Public Function CreateInstance(ByVal device As DeviceInfo) As Object
      If Not String.Equals(device.Type, "Scanner", StringComparison.OrdinalIgnoreCase) Then
        Throw New PosControlException("No service object for device type " & device.Type)
      End If
      Return New Scanner(device)
    End Function

  End Class

  ''' <summary>
  ''' A barcode scanner. Scans that arrive while data events are off wait in a queue and are raised
  ''' one at a time as DataEventEnabled is set again (it turns off after each DataEvent).
  ''' </summary>
  Public Class Scanner

#Region "Variables"

    Private ReadOnly m_Device As DeviceInfo
    Private m_IsOpen As Boolean
    Private m_IsClaimed As Boolean
    Private m_DeviceEnabled As Boolean
    Private m_DataEventEnabled As Boolean
    Private ReadOnly m_Pending As New Queue(Of Tuple(Of Byte(), String))
    Private ReadOnly m_ScanFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory,
      Environment.ExpandEnvironmentVariables(If(ConfigurationManager.AppSettings("BarcodeScanFile"), "%TEMP%\TormevoScans.txt")))
    ''' <summary>Where in the scan file the lines not yet read start.</summary>
    Private m_ScanFileRead As Long
    Private m_Timer As System.Windows.Forms.Timer

#End Region

#Region "Events"

    Public Event DataEvent As DataEventHandler
    Public Event ErrorEvent As DeviceErrorEventHandler

#End Region

    Public Sub New(ByVal device As DeviceInfo)
      m_Device = device
    End Sub

#Region "Properties"

    Public Property DecodeData As Boolean
    Public Property ScanDataLabel As Byte()
    ''' <summary>The symbology name given with the scan.</summary>
    Public Property ScanDataType As String

    Public Property DeviceEnabled() As Boolean
      Get
        Return m_DeviceEnabled
      End Get
      Set(ByVal value As Boolean)
        If value AndAlso Not m_IsClaimed Then Throw New PosControlException(m_Device.ServiceObjectName & " must be opened and claimed before it is enabled")
        m_DeviceEnabled = value
      End Set
    End Property

    Public Property DataEventEnabled() As Boolean
      Get
        Return m_DataEventEnabled
      End Get
      Set(ByVal value As Boolean)
        If value AndAlso Not m_IsOpen Then Throw New PosControlException(m_Device.ServiceObjectName & " is not open")
        m_DataEventEnabled = value
        If value AndAlso m_Pending.Count > 0 Then Deliver()
      End Set
    End Property

#End Region

#Region "Methods"

    ''' <summary>Opens the scanner: the lines already in the scan file are not scans, those added from now are.</summary>
    Public Sub Open()
      If m_IsOpen Then Throw New PosControlException(m_Device.ServiceObjectName & " is already open")
      m_IsOpen = True
      m_ScanFileRead = If(File.Exists(m_ScanFile), New FileInfo(m_ScanFile).Length, 0)
      m_Timer = New System.Windows.Forms.Timer With {.Interval = 500}
      AddHandler m_Timer.Tick, Sub() ReadScanFile()
      m_Timer.Start()
    End Sub

    Public Sub Claim(ByVal timeout As Integer)
      If Not m_IsOpen Then Throw New PosControlException(m_Device.ServiceObjectName & " is not open")
      m_IsClaimed = True
    End Sub

    Public Sub Close()
      If Not m_IsOpen Then Throw New PosControlException(m_Device.ServiceObjectName & " is not open")
      m_DeviceEnabled = False
      m_DataEventEnabled = False
      m_IsClaimed = False
      m_IsOpen = False
      m_Pending.Clear()
      m_Timer.Dispose()
    End Sub

    ''' <summary>Each whole line added to the scan file since it was last read is a scan; a file made shorter is read from its start.</summary>
    Private Sub ReadScanFile()
      Dim added As String
      Try
        If Not File.Exists(m_ScanFile) Then Return
        Using stream As New FileStream(m_ScanFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite Or FileShare.Delete)
          If stream.Length < m_ScanFileRead Then m_ScanFileRead = 0
          stream.Position = m_ScanFileRead
          added = New StreamReader(stream, Encoding.ASCII).ReadToEnd()
        End Using
      Catch ex As IOException
        ReportError()
        Return
      End Try
      Dim lineEnd As Integer = added.LastIndexOf(vbLf)
      If lineEnd < 0 Then Return
      m_ScanFileRead += lineEnd + 1
      For Each line In added.Substring(0, lineEnd).Replace(vbCr, "").Split(CChar(vbLf))
        If line.Length > 0 Then ReceiveData(Encoding.ASCII.GetBytes(line), "Unknown")
      Next
    End Sub

    ''' <summary>A barcode read by the device. Dropped unless the scanner is enabled.</summary>
    Private Sub ReceiveData(ByVal label As Byte(), ByVal symbology As String)
      If Not m_DeviceEnabled Then Return
      m_Pending.Enqueue(Tuple.Create(label, symbology))
      If m_DataEventEnabled Then Deliver()
    End Sub

    ''' <summary>A device failure, raised as ErrorEvent while the scanner is enabled.</summary>
    Private Sub ReportError()
      If m_DeviceEnabled Then RaiseEvent ErrorEvent(Me, New DeviceErrorEventArgs())
    End Sub

    Private Sub Deliver()
      Dim scan = m_Pending.Dequeue()
      ScanDataLabel = scan.Item1
      ScanDataType = scan.Item2
      m_DataEventEnabled = False
      RaiseEvent DataEvent(Me, New DataEventArgs())
    End Sub

#End Region

  End Class

End Namespace
