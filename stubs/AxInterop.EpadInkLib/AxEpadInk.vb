' Stand-in for the ePad-ink signature pad ActiveX and its WinForms wrapper (AxInterop.EpadInkLib),
' a USB pad that can't be had here. It knows only the pads it is told of (AddDevice), connects to
' one by index, and raises FirePadData for each pen sample it is given while connected.
Imports System.Drawing

Namespace AxEpadInkLib

  ''' <summary>
  ''' Pen sample of the FirePadData event: pad coordinates and touch (0 = pen lifted).
  ''' </summary>
  Public Class _DEpadInkEvents_FirePadDataEvent
    Public abs_x As Integer
    Public abs_y As Integer
    Public fTouch As Integer

    Public Sub New(ByVal abs_x As Integer, ByVal abs_y As Integer, ByVal fTouch As Integer)
      Me.abs_x = abs_x
      Me.abs_y = abs_y
      Me.fTouch = fTouch
    End Sub
  End Class

  Public Delegate Sub _DEpadInkEvents_FirePadDataEventHandler(ByVal sender As Object, ByVal e As _DEpadInkEvents_FirePadDataEvent)

  ''' <summary>
  ''' The ePad-ink control. Each pad is known by its data range (minimum and maximum X and Y).
  ''' </summary>
  Public Class AxEpadInk
    Inherits System.Windows.Forms.Control
    Implements System.ComponentModel.ISupportInitialize

#Region "Variables"

    Private ReadOnly m_Devices As New List(Of Rectangle)
    Private m_Connected As Integer = -1
    Private m_OcxState As System.Windows.Forms.AxHost.State

#End Region

    Public Event FirePadData As _DEpadInkEvents_FirePadDataEventHandler

#Region "Host"

    ''' <summary>The persisted ActiveX state from the host's resources; kept as given.</summary>
    Public Property OcxState() As System.Windows.Forms.AxHost.State
      Get
        Return m_OcxState
      End Get
      Set(ByVal value As System.Windows.Forms.AxHost.State)
        m_OcxState = value
      End Set
    End Property

    Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
    End Sub

    Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
    End Sub

#End Region

#Region "Devices and connection"

    ''' <summary>A pad plugged in, with the range its coordinates span.</summary>
    Public Sub AddDevice(ByVal minX As Integer, ByVal maxX As Integer, ByVal minY As Integer, ByVal maxY As Integer)
      m_Devices.Add(Rectangle.FromLTRB(minX, minY, maxX, maxY))
    End Sub

    Public Function GetNumDevices() As Short
      Return CShort(m_Devices.Count)
    End Function

    ''' <summary>Returns 1 when a pad with this index is known (and connects to it), else 0.</summary>
    Public Function OpenConnection(ByVal index As Short) As Short
      If index < 0 OrElse index >= m_Devices.Count Then Return 0
      m_Connected = index
      Return 1
    End Function

    Public Sub CloseConnection()
      m_Connected = -1
    End Sub

    Public Function connGetDataRangeMinX() As Integer
      Return ConnectedRange().Left
    End Function

    Public Function connGetDataRangeMaxX() As Integer
      Return ConnectedRange().Right
    End Function

    Public Function connGetDataRangeMinY() As Integer
      Return ConnectedRange().Top
    End Function

    Public Function connGetDataRangeMaxY() As Integer
      Return ConnectedRange().Bottom
    End Function

    Private Function ConnectedRange() As Rectangle
      If m_Connected < 0 Then Throw New InvalidOperationException("No ePad-ink connection is open.")
      Return m_Devices(m_Connected)
    End Function

#End Region

#Region "Ink"

    ''' <summary>A pen sample from the connected pad, raised as FirePadData. Ignored when no pad is connected.</summary>
    Public Sub PadData(ByVal absX As Integer, ByVal absY As Integer, ByVal touch As Integer)
      If m_Connected < 0 Then Return
      RaiseEvent FirePadData(Me, New _DEpadInkEvents_FirePadDataEvent(absX, absY, touch))
    End Sub

    ''' <summary>Clears the ink shown on the pad's own screen; the stand-in pad has no screen and keeps no ink.</summary>
    Public Sub connClearInk()
    End Sub

#End Region

  End Class

End Namespace
