' Stand-in for the Topaz signature pad control (Topaz SigPlusNET.dll), a serial tablet that can't
' be had here. The pad is the control's own surface: it lies over its host, and strokes drawn on
' it with the mouse's left button held give the pen points (pen up when the button is released).
' It keeps and shows the points while capture is on, draws them when asked for the signature
' image, and always answers as a connected pad.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms

Namespace Topaz

  ''' <summary>
  ''' Signature pad control. Points come in from the mouse on the control through AddPoint and
  ''' LiftPen (the pad's serial data); the host reads them back as one image with GetSigImage.
  ''' </summary>
  Public Class SigPlusNET
    Inherits System.Windows.Forms.Control

#Region "Variables"

    Private m_XStart As Integer
    Private m_XStop As Integer
    Private m_YStart As Integer
    Private m_YStop As Integer
    Private m_TabletState As Integer
    Private m_ImageXSize As Integer = 1
    Private m_ImageYSize As Integer = 1
    Private m_ImagePenWidth As Integer = 1
    ''' <summary>Strokes in tablet coordinates; the last one is open while the pen is down.</summary>
    Private ReadOnly m_Strokes As New List(Of List(Of Point))
    Private m_PenDown As Boolean

#End Region

#Region "Events"

    ''' <summary>Raised when the pen leaves the pad after a stroke.</summary>
    Public Event PenUp As EventHandler

#End Region

#Region "Tablet settings"

    Public Sub SetTabletXStart(ByVal value As Integer)
      m_XStart = value
    End Sub

    Public Sub SetTabletXStop(ByVal value As Integer)
      m_XStop = value
    End Sub

    Public Sub SetTabletYStart(ByVal value As Integer)
      m_YStart = value
    End Sub

    Public Sub SetTabletYStop(ByVal value As Integer)
      m_YStop = value
    End Sub

    ' The serial link and pad format settings below have no pad to go to here, so they change nothing.
    Public Sub SetTabletComPort(ByVal value As Integer)
    End Sub

    Public Sub SetTabletLogicalXSize(ByVal value As Integer)
    End Sub

    Public Sub SetTabletLogicalYSize(ByVal value As Integer)
    End Sub

    Public Sub SetTabletFilterPoints(ByVal value As Integer)
    End Sub

    Public Sub SetTabletTimingAdvance(ByVal value As Integer)
    End Sub

    Public Sub SetTabletBaudRate(ByVal value As Integer)
    End Sub

    Public Sub SetTabletResolution(ByVal value As Integer)
    End Sub

    Public Sub SetEncryptionMode(ByVal value As Integer)
    End Sub

    Public Sub SetSigCompressionMode(ByVal value As Integer)
    End Sub

    Public Sub SetTabletType(ByVal value As Integer)
    End Sub

    ''' <summary>1 turns capture on, 0 turns it off; points are taken only while it is on.</summary>
    Public Sub SetTabletState(ByVal value As Integer)
      m_TabletState = value
    End Sub

    ''' <summary>The stand-in pad is always there: its surface is the control itself.</summary>
    Public Function TabletConnectQuery() As Boolean
      Return True
    End Function

#End Region

#Region "Pen data"

    ''' <summary>A pen point from the pad, in tablet coordinates; kept only while capture is on.</summary>
    Private Sub AddPoint(ByVal x As Integer, ByVal y As Integer)
      If m_TabletState <> 1 Then Return
      If Not m_PenDown Then
        m_Strokes.Add(New List(Of Point))
        m_PenDown = True
      End If
      m_Strokes(m_Strokes.Count - 1).Add(New Point(x, y))
      Invalidate()
    End Sub

    ''' <summary>The pen left the pad: closes the stroke and raises PenUp.</summary>
    Private Sub LiftPen()
      If Not m_PenDown Then Return
      m_PenDown = False
      RaiseEvent PenUp(Me, EventArgs.Empty)
    End Sub

    Public Sub ClearTablet()
      m_Strokes.Clear()
      m_PenDown = False
      Invalidate()
    End Sub

#End Region

#Region "Pad surface"

    ''' <summary>The pad covers its host and lies in front of it, so the mouse signs on it.</summary>
    Protected Overrides Sub OnParentChanged(ByVal e As EventArgs)
      MyBase.OnParentChanged(e)
      If Parent Is Nothing Then Return
      Dock = DockStyle.Fill
      BringToFront()
    End Sub

    Private Sub PenOnPad(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseDown, Me.MouseMove
      If e.Button = MouseButtons.Left Then AddPoint(ToTabletX(e.X), ToTabletY(e.Y))
    End Sub

    Private Sub PenOffPad(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseUp
      If e.Button = MouseButtons.Left Then LiftPen()
    End Sub

    ''' <summary>Shows the kept strokes as the pad's window, at the control's size.</summary>
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
      MyBase.OnPaint(e)
      Using img = DrawStrokes(ClientSize.Width, ClientSize.Height, 1)
        e.Graphics.DrawImageUnscaled(img, 0, 0)
      End Using
    End Sub

    ''' <summary>A point on the control mapped into the tablet window (X start to stop).</summary>
    Private Function ToTabletX(ByVal x As Integer) As Integer
      Return m_XStart + CInt(CLng(x) * (m_XStop - m_XStart) / Math.Max(1, ClientSize.Width))
    End Function

    Private Function ToTabletY(ByVal y As Integer) As Integer
      Return m_YStart + CInt(CLng(y) * (m_YStop - m_YStart) / Math.Max(1, ClientSize.Height))
    End Function

#End Region

#Region "Image"

    Public Sub SetImageXSize(ByVal value As Integer)
      m_ImageXSize = Math.Max(1, value)
    End Sub

    Public Sub SetImageYSize(ByVal value As Integer)
      m_ImageYSize = Math.Max(1, value)
    End Sub

    Public Sub SetImagePenWidth(ByVal value As Integer)
      m_ImagePenWidth = Math.Max(1, value)
    End Sub

    ''' <summary>
    ''' The kept strokes drawn black on white at the image size, the tablet window
    ''' (X/Y start to stop) stretched over the whole image.
    ''' </summary>
    Public Function GetSigImage() As Image
      Return DrawStrokes(m_ImageXSize, m_ImageYSize, m_ImagePenWidth)
    End Function

    ''' <summary>The kept strokes on white at the given size, the tablet window stretched over it.</summary>
    Private Function DrawStrokes(ByVal width As Integer, ByVal height As Integer, ByVal penWidth As Integer) As Bitmap
      Dim bmp As New Bitmap(Math.Max(1, width), Math.Max(1, height))
      Dim xRange = Math.Max(1, m_XStop - m_XStart)
      Dim yRange = Math.Max(1, m_YStop - m_YStart)
      Using g = Graphics.FromImage(bmp), pen As New Pen(Color.Black, penWidth)
        g.Clear(Color.White)
        g.SmoothingMode = SmoothingMode.HighQuality
        For Each stroke In m_Strokes
          Dim pts = stroke.Select(Function(p) New Point(CInt(CLng(p.X - m_XStart) * width / xRange),
                                                        CInt(CLng(p.Y - m_YStart) * height / yRange))).ToArray()
          If pts.Length = 1 Then
            g.FillRectangle(Brushes.Black, pts(0).X, pts(0).Y, penWidth, penWidth)
          Else
            g.DrawLines(pen, pts)
          End If
        Next
      End Using
      Return bmp
    End Function

#End Region

  End Class

End Namespace
