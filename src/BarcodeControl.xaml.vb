Imports System.Text
Imports Microsoft.PointOfService
Imports Tormevo.Clinic.ViewModel

Partial Public Class BarcodeControl

#Region "Private Fields"
    Private m_Explorer As PosExplorer
    Private m_ScannerList As DeviceCollection
    Private m_ActiveScanner As Global.Microsoft.PointOfService.Scanner
#End Region

    ''' <summary>
    ''' Each scanner whose service object is HoneywellScanner is activated in turn, and each pass
    ''' closes the previous one, so when several match only the last stays active.
    ''' </summary>
    Private Sub InitializeScanner()
        ' Create a new POS explorer instance.
        m_Explorer = New PosExplorer

        ' Enable explorer to report devices that become available while it is running.
        AddHandler m_Explorer.DeviceAddedEvent, AddressOf Explorer_DeviceAddedEvent

        ' Find all scanners that are available.
        m_ScannerList = m_Explorer.GetDevices("Scanner")

        ' Activate each Honeywell scanner in the list automatically.
        For Each scanner As DeviceInfo In m_ScannerList
            If scanner.ServiceObjectName = "HoneywellScanner" Then
                ' Deactivate the currently activated scanner.
                DeactivateScanner()

                ' Activate the selected scanner.
                ActivateScanner(scanner)
            End If
        Next
    End Sub
#Region "Scanner Helper Methods"
    ''' <summary>
    ''' Claim waits up to 1000 ms for exclusive access. A PosControlException from Open, Claim or
    ''' enabling leaves m_ActiveScanner as Nothing.
    ''' </summary>
    Private Sub ActivateScanner(selectedScanner As DeviceInfo)
        ' Update the UI with the new event.
        UpdateEventHistory(String.Format("Activate Scanner: {0}", selectedScanner.ServiceObjectName))

        Try
            ' Create and open the scanner.
            m_ActiveScanner = TryCast(m_Explorer.CreateInstance(selectedScanner), Global.Microsoft.PointOfService.Scanner)

            ' Claim it for exclusive use. Handle a failure condition.
            m_ActiveScanner.Open()
            m_ActiveScanner.Claim(1000)

            ' Enable the scanner to begin decoding barcodes.
            m_ActiveScanner.DecodeData = True

            ' The device must be opened and claimed before it can be enabled.
            m_ActiveScanner.DeviceEnabled = True

            ' Handle the scan events.
            AddHandler m_ActiveScanner.DataEvent, AddressOf ActiveScanner_DataEvent
            AddHandler m_ActiveScanner.ErrorEvent, AddressOf ActiveScanner_ErrorEvent

            ' Begin listening for scans.
            m_ActiveScanner.DecodeData = True
            ' Data events are enabled last, after both handlers are attached, so no scan arrives
            ' before DataEvent is wired.
            m_ActiveScanner.DataEventEnabled = True
        Catch posex As PosControlException
            ' Update the UI with the new event.
            UpdateEventHistory(String.Format("Activation Failed: {0}", selectedScanner.ServiceObjectName))

            ' Reset the scanner variable.
            DeactivateScanner()
        End Try
    End Sub
    ''' <summary>
    ''' The field is cleared even when Close throws, so it never keeps a scanner whose close failed.
    ''' </summary>
    Private Sub DeactivateScanner()
        If m_ActiveScanner IsNot Nothing Then
            ' Update the UI with the new event.
            UpdateEventHistory(("Deactivate Current Scanner"))

            Try
                ' Try to close (release and disable) the active scanner.
                m_ActiveScanner.Close()
            Catch posex As PosControlException
                ' Update the UI with the new event.
                UpdateEventHistory("Close Failed")
            Finally
                ' Reset the active scanner.
                m_ActiveScanner = Nothing
            End Try
        End If
    End Sub
    Private Sub ActiveScanner_DataEvent(ByVal sender As Object, ByVal e As DataEventArgs)
        ' Update the UI with the new event.
        UpdateEventHistory("Data Event")

        ' ASCII Encoding is used for tag translation, if used.
        Dim asciiEncoding As New ASCIIEncoding

        ' ScanDataLabel bytes are read as ASCII, and any byte above 127 decodes to '?'.
        Dim dataString As String
        Dim scanDataType As String

        ' The service turns DataEventEnabled off after each DataEvent, so without re-enabling it
        ' here no further scans are reported.
        Try
            ' Get the data label and data type of the scan.
            dataString = asciiEncoding.GetString(m_ActiveScanner.ScanDataLabel)
            scanDataType = m_ActiveScanner.ScanDataType.ToString()
            EventAggregatorservice.EventService.GetEvent(Of BarcodeScannedEvent)().Publish(New BarcodeScanEventArgs With {.Label = dataString, .Symbology = scanDataType})

            ' Reenable the data event.
            m_ActiveScanner.DataEventEnabled = True
        Catch posex As PosControlException
            ' Update the UI with the new event.
            UpdateEventHistory("DataEvent Operation Failed")
        End Try
    End Sub
    ''' <summary>
    ''' This activates any added scanner, not only HoneywellScanner, and calls
    ''' DeactivateScanner first.
    ''' </summary>
    Private Sub Explorer_DeviceAddedEvent(sender As Object, e As DeviceChangedEventArgs)
        ' Activate the scanner.
        If e.Device.Type = "Scanner" Then
            DeactivateScanner()
            ActivateScanner(e.Device)
        End If
    End Sub
    Private Sub ActiveScanner_ErrorEvent(sender As Object, e As DeviceErrorEventArgs)
        ' Update the UI with the new event.
        UpdateEventHistory("Error Event")

        ' This keeps later scans reported after an error event.
        Try
            ' Reenable the data event.
            m_ActiveScanner.DataEventEnabled = True
        Catch posex As PosControlException
            ' Update the UI with the new event.
            UpdateEventHistory("ErrorEvent Operation Failed")
        End Try
    End Sub
    Private Sub BarcodeControl_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        If m_Explorer Is Nothing Then InitializeScanner()
    End Sub
    Private Sub BarcodeControl_Unloaded(sender As Object, e As RoutedEventArgs) Handles Me.Unloaded
        DeactivateScanner()
        m_Explorer = Nothing
    End Sub
    Private Sub UpdateEventHistory(newEvent As String)
    End Sub
#End Region

End Class
