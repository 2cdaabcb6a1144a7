' Stand-in for the Health o meter USB scale library (HealthOMeterV2Scales, over the USBXpress driver),
' a device that can't be had here. What the scale shows is the last line of a plain text file named
' by the appSettings key ScaleReadingFile (by default %TEMP%\TormevoScale.txt; a relative path is
' beside the program): from creation until Dispose the scale reads it, at once and then twice a
' second on the creating thread, and each change of the file sets that line as the weight in the
' units required (SetWeight), or, when the line is empty or no number, takes the weight away. With
' no weight, or once it is older than KeepLatestReadingForSeconds, it reports that no scale answered.
Imports System.Configuration
Imports System.Globalization
Imports System.IO

Namespace HealthOMeterV2Scales

  Public Enum ScaleUnits
    Kilograms
  End Enum

  Public Enum ScaleErrors
    None
    NoScaleAtCOMPortMinusOne
  End Enum

  ''' <summary>One reading: a weight in the units the scale was told to use, or an error with no weight.</summary>
  Public Class ScaleReading

    Private ReadOnly m_Weight As Decimal
    Private ReadOnly m_Error As ScaleErrors
    Private ReadOnly m_TakenAt As DateTime = DateTime.Now

    Public Sub New(ByVal scaleError As ScaleErrors)
      m_Error = scaleError
    End Sub

    Public Sub New(ByVal weight As Decimal)
      m_Weight = weight
    End Sub

    Public ReadOnly Property Weight() As Decimal
      Get
        Return m_Weight
      End Get
    End Property

    Public ReadOnly Property ScaleError() As ScaleErrors
      Get
        Return m_Error
      End Get
    End Property

    Friend ReadOnly Property TakenAt() As DateTime
      Get
        Return m_TakenAt
      End Get
    End Property

  End Class

  Public Class ReadingChangedArgs
    Inherits EventArgs

    Public ReadOnly Property Reading As ScaleReading

    Public Sub New(ByVal reading As ScaleReading)
      Me.Reading = reading
    End Sub
  End Class

  Public Class ScaleStatusArgs
    Inherits EventArgs

    Public ReadOnly Property ExceptionThrown As Exception

    Public Sub New(ByVal exceptionThrown As Exception)
      Me.ExceptionThrown = exceptionThrown
    End Sub
  End Class

  Public Delegate Sub ReadingChangedHandler(ByVal o As Object, ByVal e As ReadingChangedArgs)
  Public Delegate Sub StatusChangedHandler(ByVal o As Object, ByVal e As ScaleStatusArgs)

  ''' <summary>
  ''' The scale. Each weight set on it becomes the current reading and is raised as ReadingChanged;
  ''' a weight taken away is raised as a no-scale reading.
  ''' </summary>
  Public Class HealthOMeterScale
    Implements IDisposable

#Region "Variables"

    Private m_Latest As ScaleReading
    Private m_Disposed As Boolean
    Private ReadOnly m_File As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory,
      Environment.ExpandEnvironmentVariables(If(ConfigurationManager.AppSettings("ScaleReadingFile"), "%TEMP%\TormevoScale.txt")))
    Private m_FileText As String
    Private ReadOnly m_Timer As New System.Windows.Forms.Timer With {.Interval = 500}

#End Region

#Region "Events"

    Public Event ReadingChanged As ReadingChangedHandler
    Public Event StatusChanged As StatusChangedHandler

#End Region

#Region "Properties"

    Public Property KeepLatestReadingForSeconds As Integer
    Public Property MaximumReadingsToKeep As Integer
    Public Property MaximumSecondsToKeepReadings As Integer
    Public Property UnitsRequired As ScaleUnits

#End Region

#Region "Methods"

    Public Sub New()
      ReadFile()
      AddHandler m_Timer.Tick, Sub() ReadFile()
      m_Timer.Start()
    End Sub

    ''' <summary>When the file has changed: its last line as the weight, or an empty or non-numeric line (or none) as no weight.</summary>
    Private Sub ReadFile()
      Dim lines As String()
      Try
        lines = If(File.Exists(m_File), File.ReadAllLines(m_File), New String() {})
      Catch ex As IOException
        Return ' the file is being written; read it on the next tick
      End Try
      Dim text As String = String.Join(vbLf, lines)
      If text = m_FileText Then Return
      m_FileText = text
      Dim weight As Decimal
      If Decimal.TryParse(lines.LastOrDefault(), NumberStyles.Number, CultureInfo.InvariantCulture, weight) Then
        SetWeight(weight)
      Else
        m_Latest = Nothing
        RaiseEvent ReadingChanged(Me, New ReadingChangedArgs(CurrentReading()))
      End If
    End Sub

    ''' <summary>A weight read off the scale, in UnitsRequired (the stand-in converts nothing).</summary>
    Private Sub SetWeight(ByVal weight As Decimal)
      m_Latest = New ScaleReading(weight)
      RaiseEvent ReadingChanged(Me, New ReadingChangedArgs(m_Latest))
    End Sub

    ''' <summary>The weight last set while it is fresh; otherwise a no-scale reading.</summary>
    Public Function CurrentReading() As ScaleReading
      If m_Latest Is Nothing OrElse m_Disposed OrElse
         (KeepLatestReadingForSeconds > 0 AndAlso DateTime.Now - m_Latest.TakenAt > TimeSpan.FromSeconds(KeepLatestReadingForSeconds)) Then
        Return New ScaleReading(ScaleErrors.NoScaleAtCOMPortMinusOne)
      End If
      Return m_Latest
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
      m_Timer.Dispose()
      m_Disposed = True
      m_Latest = Nothing
    End Sub

#End Region

  End Class

End Namespace
