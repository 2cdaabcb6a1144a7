' Wraps the HealthOMeter scale component in a Windows Forms control and forwards its readings to
' the rest of the application. Construction first writes the 32-bit and 64-bit USB DLLs from
' embedded resources into the application's base directory. It then builds the component,
' subscribes to its reading and status events, and publishes the current reading at once. Every
' reading goes through SetReading to the shared event aggregator as a
' HealthOMeterValuesChangedEvent. A scale exception reported through status, any caught failure,
' and disposing the control each dispose the scale.
Imports HealthOMeterV2Scales
Imports System.IO
Imports Tormevo.Clinic.View.My.Resources
Imports Microsoft.Practices.Composite.Events

Public Class HealthOMeterWinFormUserControl

    Private Sub AddUSBDLL(ByVal Bit32 As Boolean)

        Dim baseDirectory As String = AppDomain.CurrentDomain.BaseDirectory
        Dim fullFileName As String
        If (Bit32) Then
            fullFileName = baseDirectory & USB32DLLName & ".dll"
        Else
            fullFileName = baseDirectory & USB64DLLName & ".dll"
        End If

        ' An existing file is never overwritten, so a DLL already in the directory stays as it is.
        ' A missing one is created from the resource bytes, and closing the BinaryWriter also
        ' closes the underlying file stream.
        If Not FileIO.FileSystem.FileExists(fullFileName) Then
            Dim file As New StreamWriter(fullFileName, False)
            Dim writer As New BinaryWriter(file.BaseStream)
            If (Bit32) Then
                writer.Write(My.Resources.SiUSBXp32)
            Else
                writer.Write(My.Resources.SiUSBXp64)
            End If
            writer.Close()
        End If

    End Sub

    Public Sub New()

        Try
            ' Both DLLs are written before InitializeComponent, so they are present by the time
            ' the scale component is created.
            AddUSBDLL(True)
            AddUSBDLL(False)

            InitializeComponent()


            AddHandler Me.HealthOMeter.ReadingChanged, New HealthOMeterV2Scales.ReadingChangedHandler(AddressOf HOAReadingChanged)
            AddHandler Me.HealthOMeter.StatusChanged, New HealthOMeterV2Scales.StatusChangedHandler(AddressOf HOScale_StatusChanged)
            SetReading(HealthOMeter.CurrentReading())
        Catch ex As Exception
            HandleExceptions(ex)
        End Try
    End Sub

    Private Sub HOAReadingChanged(ByVal o As Object, ByVal e As HealthOMeterV2Scales.ReadingChangedArgs)
        Try
            SetReading(e.Reading)
        Catch ex As Exception
            HandleExceptions(ex)
        End Try
    End Sub

    Private Sub HOScale_StatusChanged(ByVal o As Object, ByVal e As HealthOMeterV2Scales.ScaleStatusArgs)
        Try
            ' Exceptions are reported here
            If Not (e.ExceptionThrown Is Nothing) Then
                ' An exception that the scale reports through its status disposes the scale. No
                ' reading is published for that failure here.
                Me.HealthOMeter.Dispose()
            End If
        Catch ex As Exception
            HandleExceptions(ex)
        End Try
    End Sub

    Dim _sr As New HealthOMeterV2Scales.ScaleReading(HealthOMeterV2Scales.ScaleErrors.NoScaleAtCOMPortMinusOne)

    Private Sub SetReading(ByVal sr As HealthOMeterV2Scales.ScaleReading)
        Try
            ' Publish scale reading to UI
            Dim eventAggregator As IEventAggregator = Tormevo.Clinic.ViewModel.EventAggregatorservice.EventService
            Dim healthOMeterValueChanged = eventAggregator.GetEvent(Of Tormevo.Clinic.ViewModel.HealthOMeterValuesChangedEvent)()
            healthOMeterValueChanged.Publish(sr)
        Catch ex As Exception
            HandleExceptions(ex)
        End Try
    End Sub

    ''' <summary>The scale is not in components, so it is released here with the control.</summary>
    Private Sub HealthOMeterWinFormUserControl_Disposed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Disposed
        If HealthOMeter IsNot Nothing Then HealthOMeter.Dispose()
    End Sub

    Private Sub HandleExceptions(ByVal ex As Exception)
        ' Any failure while wiring up or publishing disposes the scale, if it was created.
        If HealthOMeter IsNot Nothing Then HealthOMeter.Dispose()
        Try

        Catch
        End Try
    End Sub

End Class
