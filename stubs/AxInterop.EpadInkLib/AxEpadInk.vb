' Stand-in for the ePad-ink signature pad ActiveX and its WinForms wrapper (AxInterop.EpadInkLib),
' a USB pad that can't be had here. It knows one pad, whose surface is the control itself: it
' shows itself over its host, and while connected, strokes drawn on it with the mouse's left button
' held give the pen samples, raised as FirePadData (touch 0 when the button is released) and shown
' as ink on the pad's screen until connClearInk.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms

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
  ''' The ePad-ink control. Each pad is known by its data range (minimum and maximum X and Y); the
  ''' one pad here spans 0 to 2000 by 0 to 1200.
  ''' </summary>
  Public Class AxEpadInk
    Inherits System.Windows.Forms.Control
    Implements System.ComponentModel.ISupportInitialize

#Region "Variables"

    Private ReadOnly m_Devices As New List(Of Rectangle) From {Rectangle.FromLTRB(0, 0, 2000, 1200)}
    Private m_Connected As Integer = -1
    ''' <summary>The ink on the pad's screen, in control pixels.</summary>
    Private ReadOnly m_Ink As New GraphicsPath()
    Private m_LastInk As Point?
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

    ''' <summary>
    ''' A pen sample at a point of the control while a pad is connected: inked on the pad's screen
    ''' while touching, and raised as FirePadData in the pad's data range.
    ''' </summary>
    Private Sub PadData(ByVal at As Point, ByVal touch As Integer)
      If m_Connected < 0 Then Return
      If touch = 0 Then
        m_LastInk = Nothing
      Else
        If m_LastInk Is Nothing Then m_Ink.StartFigure()
        m_Ink.AddLine(If(m_LastInk, at), at)
        m_LastInk = at
        Invalidate()
      End If
      Dim range = m_Devices(m_Connected)
      RaiseEvent FirePadData(Me, New _DEpadInkEvents_FirePadDataEvent(range.Left + CInt(CLng(at.X) * range.Width / Math.Max(1, ClientSize.Width)),
                                                                     range.Top + CInt(CLng(at.Y) * range.Height / Math.Max(1, ClientSize.Height)), touch))
    End Sub

    ''' <summary>Clears the ink shown on the pad's own screen.</summary>
    Public Sub connClearInk()
      m_Ink.Reset()
      m_LastInk = Nothing
      Invalidate()
    End Sub

#End Region

#Region "Pad surface"

    ''' <summary>
    ''' The ActiveX is a hidden control in its host; the stand-in's pad is its surface, so it shows
    ''' itself over the whole host, in front, where the mouse signs on it.
    ''' </summary>
    Protected Overrides Sub OnParentChanged(ByVal e As EventArgs)
      MyBase.OnParentChanged(e)
      If Parent Is Nothing Then Return
      Dock = DockStyle.Fill
      Visible = True
      BringToFront()
    End Sub

    Private Sub PenOnPad(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseDown, Me.MouseMove
      If e.Button = MouseButtons.Left Then PadData(e.Location, 1)
    End Sub

    Private Sub PenOffPad(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseUp
      If e.Button = MouseButtons.Left Then PadData(e.Location, 0)
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
      MyBase.OnPaint(e)
      e.Graphics.Clear(Color.White)
      e.Graphics.DrawPath(Pens.Black, m_Ink)
    End Sub

#End Region

  End Class

End Namespace
