' A WinForms control that captures a handwritten signature from one of two pad libraries, chosen
' by the configured pad type string. Call OpenConnection before signing. With the ePad device,
' each pen sample is scaled from device coordinates and drawn into m_Bitmap. With the Topaz
' device, m_Bitmap is replaced by the device's image on each pen-up. Either way the bitmap is
' painted on picSignature and published as a WPF BitmapSource through UpdateSignatureView.
' ClearSignature discards m_Bitmap, and SaveSignatureToFile writes it as JPEG into isolated
' storage.
Imports AxEpadInkLib

Imports System.Drawing
Imports System.IO
Imports System.IO.IsolatedStorage
Imports System.Drawing.Printing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports Tormevo.Framework
Imports System.Windows.Media.Imaging

Imports Tormevo.Clinic.ViewModel
Imports System.Windows.Interop

Public Class SignaturePadWinFormUserControl
  Inherits System.Windows.Forms.UserControl

#Region "Variables"

  Private m_NumDevices As Int16
  ''' <summary>
  ''' The device coordinate range, read when the ePad connection opens, is used to scale samples to
  ''' picSignature pixels.
  ''' </summary>
  Private m_XMin As Integer
  Private m_XMax As Integer
  Private m_YMin As Integer
  Private m_YMax As Integer
  ''' <summary>
  ''' True after the pen lifts, so the next sample starts a new stroke instead of joining the last
  ''' point.
  ''' </summary>
  Private m_IsFirstTouch As Boolean
  Private m_LastX As Integer
  Private m_LastY As Integer
  Private m_IsOpen As Boolean
  ''' <summary>
  ''' Shared by both pad paths; Nothing means no signature has been captured yet.
  ''' </summary>
  Private m_Bitmap As Bitmap
  Private m_ReplacedImage As Image
  ''' <summary>
  ''' Compared exactly with "Topaz Systems" and "ePad-ink"; any other value makes open, close and
  ''' clear skip the device calls.
  ''' </summary>
  Private m_SigPadType As String

#End Region

#Region "Methods"

  ''' <summary>
  ''' Frees the GDI handles made by GetHbitmap, which garbage collection does not release.
  ''' </summary>
  <System.Runtime.InteropServices.DllImport("gdi32.dll")> _
Private Shared Function DeleteObject(ByVal hObject As IntPtr) As Boolean
  End Function

#End Region

#Region "Events"

  Event FirePadData(ByVal e As AxEpadInkLib._DEpadInkEvents_FirePadDataEvent)
  Public Delegate Sub UpdateSignatureViewEventHandler(ByVal BitmapSource As BitmapSource)
  Public Event UpdateSignatureView As UpdateSignatureViewEventHandler

#End Region

#Region "Constructor"

  Public Sub New()
    m_SigPadType = Tormevo.Clinic.ViewModel.ConfigurationSettings.GetSigPadType()
    'Initialize the winform design
    InitializeComponent()
  End Sub

#End Region

#Region "Component Designer generated code"

#Region "Public Methods"

  Public ReadOnly Property EPadInkControl() As AxEpadInkLib.AxEpadInk
    Get
      Return AxEpadInk1
    End Get
  End Property

  Public ReadOnly Property AxSigPlusControl() As Topaz.SigPlusNET
    Get
      Return AxSigPlus
    End Get
  End Property

  Public ReadOnly Property NumDevices() As Int16
    Get
      ' Queries the device on every read and caches the count.
      m_NumDevices = AxEpadInk1.GetNumDevices
      Return m_NumDevices
    End Get
  End Property

  Public ReadOnly Property IsConnectionOpen() As Boolean
    Get
      Return m_IsOpen
    End Get
  End Property

  ''' <summary>
  ''' m_IsOpen becomes True only on a confirmed connection; any exception leaves it False.
  ''' </summary>
  Public Sub OpenConnection()
    Try

      'Initialize variables
      m_IsOpen = False

      If Not m_SigPadType Is Nothing AndAlso m_SigPadType.Equals("Topaz Systems") Then

        AxSigPlus.SetTabletState(1)
        If (AxSigPlus.TabletConnectQuery()) Then
          AxSigPlus.SetTabletState(1)
          m_IsOpen = True
        End If

      ElseIf Not m_SigPadType Is Nothing AndAlso m_SigPadType.Equals("ePad-ink") Then

        m_NumDevices = AxEpadInk1.GetNumDevices()

        Dim iConnection As Short
        ' Opens index count minus one, the last reported device; with 3 devices, index 2.
        iConnection = AxEpadInk1.OpenConnection(m_NumDevices - 1)
        ' A return of 1 means connected, and only then is the data range stored.
        If iConnection = 1 Then
          m_XMin = AxEpadInk1.connGetDataRangeMinX()
          m_XMax = AxEpadInk1.connGetDataRangeMaxX
          m_YMin = AxEpadInk1.connGetDataRangeMinY
          m_YMax = AxEpadInk1.connGetDataRangeMaxY
          m_IsOpen = True
        End If

      End If

    Catch ex As Exception
      m_IsOpen = False
    End Try
  End Sub

  Public Sub CloseConnection()
    Try
      If Not m_SigPadType Is Nothing AndAlso m_SigPadType.Equals("Topaz Systems") Then
          AxSigPlus.SetTabletState(0)
      ElseIf Not m_SigPadType Is Nothing AndAlso m_SigPadType.Equals("ePad-ink") Then
          AxEpadInk1.CloseConnection()
      End If

      ' m_IsOpen is cleared even when the device call throws.
      m_IsOpen = False
    Catch ex As Exception
      m_IsOpen = False
    End Try
  End Sub

  Public Sub ClearSignature()
    Try

      If Not m_SigPadType Is Nothing AndAlso m_SigPadType.Equals("Topaz Systems") Then
        AxSigPlus.ClearTablet()
      ElseIf Not m_SigPadType Is Nothing AndAlso m_SigPadType.Equals("ePad-ink") Then
        AxEpadInk1.connClearInk()
      End If

      ' Disposing the bitmap and refreshing the picture box erases the on-screen signature for
      ' either pad type.
      If (Not m_Bitmap Is Nothing) Then
        m_Bitmap.Dispose()
        m_Bitmap = Nothing
        picSignature.Refresh()
      End If

    Catch ex As Exception
      Dim strError As String = "Error"
    End Try
  End Sub

  Private Sub EPadInkAxControl_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
    m_NumDevices = 1
    m_IsFirstTouch = True
    m_IsOpen = False
  End Sub

  Private Sub EPadInkAxControl_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
  End Sub

  ''' <summary>
  ''' Raises the raw event first, then draws the sample.
  ''' </summary>
  Private Sub AxEpadInk1_FirePadData(ByVal sender As Object, ByVal e As AxEpadInkLib._DEpadInkEvents_FirePadDataEvent) Handles AxEpadInk1.FirePadData

    RaiseEvent FirePadData(e)

    Dim pen As Pen = New Pen(Color.Black, 1.0F)
    ' Example: with XMin 0, XMax 2000, a width of 400 and abs_x 500, x = 400*500/2000 = 100.
    Dim x As Integer = CInt((picSignature.Width * (e.abs_x - m_XMin)) / (m_XMax - m_XMin))
    Dim y As Integer = CInt((picSignature.Height * (e.abs_y - m_YMin)) / (m_YMax - m_YMin))

    ' fTouch 0 means the pen is up, so nothing is drawn.
    If e.fTouch = 0 Then
      'releasing the signature board
      m_IsFirstTouch = True
    Else
      'touching the signature board
      'show the image on the screen
      If (m_Bitmap Is Nothing) Then
        ' A white bitmap the size of the picture box is created on the first touch.
        m_Bitmap = New Bitmap(picSignature.Width, picSignature.Height)
        Using g = Graphics.FromImage(m_Bitmap)
          g.FillRectangle(Brushes.White, 0, 0, picSignature.Width, picSignature.Height)
        End Using
      End If

      Using g = Graphics.FromImage(m_Bitmap)
        g.SmoothingMode = SmoothingMode.HighQuality
        g.CompositingQuality = Drawing2D.CompositingQuality.HighQuality
        g.InterpolationMode = InterpolationMode.High

        ' Draw line to screen.
        If (m_IsFirstTouch) Then
          ' A zero-length line marks the first point of a stroke.
          g.DrawLine(pen, x, y, x, y)
          m_IsFirstTouch = False
        Else
          g.DrawLine(pen, m_LastX, m_LastY, x, y)
        End If
      End Using

      Using g = picSignature.CreateGraphics()
        g.DrawImageUnscaled(m_Bitmap, 0, 0)
      End Using
    End If

      ' The last point is updated on pen-up as well, but the next touch ignores it because
      ' m_IsFirstTouch is set.
      m_LastX = x
      m_LastY = y

      If m_Bitmap Is Nothing Then
          Exit Sub
      End If

      ' The handle is deleted in Finally even if the conversion or an event handler throws; the
      ' inner Catch swallows those exceptions.
      Dim lhBitmap = m_Bitmap.GetHbitmap()

      Try

          Try

              Dim bSource As BitmapSource = System.Windows.Interop.Imaging.CreateBitmapSourceFromHBitmap(lhBitmap, IntPtr.Zero, System.Windows.Int32Rect.Empty, BitmapSizeOptions.FromEmptyOptions())
              RaiseEvent UpdateSignatureView(bSource)

          Catch ex As Exception
          End Try

      Finally
          DeleteObject(lhBitmap)
      End Try

  End Sub

  ''' <summary>
  ''' Returns True with err Nothing on success. Otherwise it returns False with err set; an
  ''' exception also closes the device connection.
  ''' </summary>
  Public Function SaveSignatureToFile(ByVal filePath As String, ByRef err As String) As Boolean
    Try

      err = Nothing

      If Not m_Bitmap Is Nothing Then
        Dim msImage As New MemoryStream

        ' Encoding in memory first gives a byte length to check against the free space of the
        ' store.
        m_Bitmap.Save(msImage, ImageFormat.Jpeg)

        Dim storageFile As IsolatedStorageFile = FileStorage.GetIsolatedStorageFile()

        If storageFile.AvailableFreeSpace < msImage.Length Then
          Throw New Exception("Not enough disk space to save signature")
        Else
          If Not storageFile.DirectoryExists("Tormevo\Temp") Then
            storageFile.CreateDirectory("Tormevo\Temp")
          End If

          ' filePath is resolved inside the isolated store; the "Tormevo\Temp" directory is
          ' ensured first.
          Using fs = storageFile.CreateFile(filePath)
            Dim ba As Byte() = msImage.ToArray()
            fs.Write(ba, 0, ba.Length)
          End Using
        End If

        Return True
      Else
        err = "Signature Image is not captured"
        Return False
      End If

    Catch ex As Exception
      err = ex.Message
      CloseConnection()
      Return False
    End Try
  End Function


  Private Sub AxSigPlus_PenUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles AxSigPlus.PenUp

    If (m_Bitmap Is Nothing) Then
      m_Bitmap = New Bitmap(picSignature.Width, picSignature.Height)
      Using g = Graphics.FromImage(m_Bitmap)
        g.FillRectangle(Brushes.White, 0, 0, picSignature.Width, picSignature.Height)
      End Using
    End If

    ' Sizing the device image to the picture box makes it fill the same area as the on-screen
    ' drawing.
    AxSigPlus.SetImageXSize(picSignature.Width)
    AxSigPlus.SetImageYSize(picSignature.Height)
    AxSigPlus.SetImagePenWidth(1)

    ' On every pen-up, m_Bitmap is replaced with the device's full current image.
    m_Bitmap = New Bitmap(AxSigPlus.GetSigImage())
    Using g = picSignature.CreateGraphics()
      g.DrawImage(m_Bitmap, New Point(0, 0))
    End Using

    ' Passing White sets the background used for transparent pixels in the GDI bitmap.
    Dim luBitmap = m_Bitmap.GetHbitmap(Color.White)

    Try

      Try

        Dim bSource As BitmapSource = System.Windows.Interop.Imaging.CreateBitmapSourceFromHBitmap(luBitmap, IntPtr.Zero, System.Windows.Int32Rect.Empty, BitmapSizeOptions.FromEmptyOptions())
        RaiseEvent UpdateSignatureView(bSource)

      Catch ex As Exception
      End Try

    Finally
      DeleteObject(luBitmap)
    End Try

  End Sub

#End Region


#Region " EpadInk Control "


#End Region

#Region " Topaz Systems "


#End Region

#End Region

End Class
