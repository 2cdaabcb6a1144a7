Imports System.Configuration
Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports System.Text
Imports System.Windows.Forms
Imports Microsoft.PointOfService
Imports Tormevo.Clinic.ViewModel
Imports Tormevo.Framework
Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy
Imports Xunit

''' <summary>
''' The device jobs: the program's WinForms device hosts and the scanner, with the device stand-ins
''' fed as a user feeds them (the mouse on the pad, lines in the scale and scanner files), and the
''' view-model side of the signature through the events its view answers.
''' </summary>
Public Class DeviceTests
    Implements IClassFixture(Of StandInServerFixture)

    ''' <summary>
    ''' The facade of the shared fixture; every save and search in these tests goes through it.
    ''' </summary>
    Private ReadOnly m_Facade As DataFacadeProxy

    Public Sub New(fixture As StandInServerFixture)
        m_Facade = fixture.Facade
    End Sub

    <Fact>
    Public Sub WeightsWrittenToTheScaleFileReachTheWeightEntry()
        ' The file path comes from configuration and is taken relative to the test's base
        ' directory. The file is emptied first so lines left by an earlier run are not read as new
        ' weights.
        Dim scaleFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, ConfigurationManager.AppSettings("ScaleReadingFile"))
        File.WriteAllText(scaleFile, String.Empty)
        Dim vm As New ScaleReadingVM()
        ' The host control stays alive for the whole Using block while lines are written to the
        ' file.
        Using host As New Tormevo.Clinic.View.HealthOMeterWinFormUserControl()
            For Each weight In {12.4D, 13.1D}
                ' The invariant culture writes the weight with a "." decimal point, whatever the
                ' machine's culture is.
                File.AppendAllText(scaleFile, weight.ToString(CultureInfo.InvariantCulture) & vbLf)
                Assert.True(WaitFor(Function() vm.Weight.Equals(weight)))
            Next

            ' A line that is not a number clears the weight and leaves a message for the user.
            File.AppendAllText(scaleFile, "stepped off" & vbLf)
            Assert.True(WaitFor(Function() Not vm.Weight.HasValue))
            Assert.NotNull(vm.Message)
        End Using
    End Sub

    ''' <summary>
    ''' Each pad type opens in the host and the mouse on its pad control reaches the host's pen
    ''' handler. That handler draws the WPF preview, so under Mono it stops there, at the missing
    ''' PresentationCore, before the signature is kept for saving. Each pad type runs in a domain whose
    ''' configuration names it.
    ''' </summary>
    <Theory>
    <InlineData("Topaz Systems")>
    <InlineData("ePad-ink")>
    Public Sub PadOpensAndItsPenReachesTheHost(padType As String)
        ' A new domain reads its own configuration file, so each pad type gets a domain whose
        ' configuration names that type.
        Dim config As String = Path.GetTempFileName()
        File.WriteAllText(config, String.Format("<configuration><appSettings><add key=""SigPadType"" value=""{0}"" /></appSettings></configuration>", padType))
        Dim domain = AppDomain.CreateDomain(padType, Nothing, New AppDomainSetup With {.ApplicationBase = AppDomain.CurrentDomain.BaseDirectory, .ConfigurationFile = config})
        Try
            domain.DoCallBack(AddressOf SignOnThePad)
        Finally
            ' The domain is unloaded and the temporary file deleted even when the callback's
            ' assertion fails.
            AppDomain.Unload(domain)
            File.Delete(config)
        End Try
    End Sub

    ''' <summary>
    ''' This method is Shared, so the callback carries no test instance into the other domain.
    ''' </summary>
    Private Shared Sub SignOnThePad()
        Using host As New Tormevo.Clinic.View.SignaturePadWinFormUserControl()
            host.OpenConnection()
            Assert.True(host.IsConnectionOpen)

            ' With two arguments, If returns the first that is not Nothing. That picks whichever
            ' pad control the host created.
            Dim pad As Control = If(CType(host.EPadInkControl, Control), host.AxSigPlusControl)
            Dim thrown = Record.Exception(Sub()
                                           For Each stroke In {"OnMouseDown", "OnMouseMove", "OnMouseUp"}
                                               ' The mouse handlers are protected, so reflection
                                               ' calls them in the order a stroke takes, with the
                                               ' left button at (120, 80).
                                               GetType(Control).GetMethod(stroke, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(pad, {New MouseEventArgs(MouseButtons.Left, 1, 120, 80, 0)})
                                           Next
                                       End Sub)
            ' Invoke wraps a thrown exception, so the message of interest is on the
            ' InnerException.
            Assert.Contains("PresentationCore", thrown.InnerException.Message)
        End Using
    End Sub

    <Fact>
    Public Sub SavedSignatureGoesToTheServerAndItsFileIsRemoved()
        ' The pad writes these bytes to the file, and the test checks that the same bytes come
        ' back from the server.
        Dim jpeg As Byte() = {&HFF, &HD8, &HFF, &HE0, 1, 2, 3, &HFF, &HD9}
        Dim written As String = Nothing
        ' Stands in for the signature pad view: writes the file it is asked for and replies with its path.
        Dim pad As Action(Of SignaturePadRequestEventArgs) =
            Sub(e)
                Using store = FileStorage.GetIsolatedStorageFile()
                    store.CreateDirectory("Tormevo\Temp")
                    Using file = store.CreateFile(e.ParamString)
                        file.Write(jpeg, 0, jpeg.Length)
                    End Using
                    written = e.ParamString
                End Using
                ' The reply carries success and the path of the written file, which the view model
                ' then reads and uploads.
                e.Callback(New SignaturePadResponseEventArgs(True, e.ParamString))
            End Sub
        Dim saveEvent = EventAggregatorservice.EventService.GetEvent(Of SignaturePadSaveToFileEvent)()
        ' The event service is shared by every test, so the handler is removed in the Finally
        ' block. A later test would otherwise still get this handler.
        saveEvent.Subscribe(pad)
        Try
            Dim vm As New SignatureVM(m_Facade)
            vm.SaveCommand.Execute(Nothing)

            Dim saved As DataRecord = m_Facade.GetRecord("Signature", vm.SavedSignatureId)
            ' The server keeps the image as Base64 text of the file's bytes.
            Assert.Equal(jpeg, Convert.FromBase64String(saved("Image")))
            Using store = FileStorage.GetIsolatedStorageFile()
                ' After the upload, the view model removes the file it was given.
                Assert.False(store.FileExists(written))
            End Using
        Finally
            saveEvent.Unsubscribe(pad)
        End Try
    End Sub

    <Fact>
    Public Sub FailedSignatureSaveShowsThePadsReason()
        Dim saveEvent = EventAggregatorservice.EventService.GetEvent(Of SignaturePadSaveToFileEvent)()
        ' A failed reply carries the reason as its text. The view model shows that text and
        ' records no signature.
        Dim pad As Action(Of SignaturePadRequestEventArgs) = Sub(e) e.Callback(New SignaturePadResponseEventArgs(False, "Signature Image is not captured"))
        saveEvent.Subscribe(pad)
        Try
            Dim vm As New SignatureVM(m_Facade)
            vm.SaveCommand.Execute(Nothing)

            Assert.Equal("Signature Image is not captured", vm.Message)
            Assert.Null(vm.SavedSignatureId)
        Finally
            saveEvent.Unsubscribe(pad)
        End Try
    End Sub

    <Fact>
    Public Sub LinesAddedToTheScanFileFindTheirUPCs()
        Dim upcs = {"070074640709", "041224701234"}
        For Each upc In upcs
            Dim record As New DataRecord()
            record("UPC") = upc
            record("Description") = "Formula " & upc
            m_Facade.Save("UPC", record)
        Next
        Dim vm As New UPCSearchCriteriaVM(m_Facade)
        ' The scanner as BarcodeControl activates it, and its DataEvent handler.
        Dim explorer As New PosExplorer()
        ' The scanner is found by its service object name among the scanner devices.
        Dim scanner = DirectCast(explorer.CreateInstance(explorer.GetDevices("Scanner").Single(Function(d) d.ServiceObjectName = "HoneywellScanner")), Scanner)
        scanner.Open()
        ' Claim waits up to 1000 ms for exclusive use of the device.
        scanner.Claim(1000)
        scanner.DeviceEnabled = True
        ' UnifiedPOS turns DataEventEnabled off after each data event, so the handler turns it on
        ' again for the next line. Without this, only the first UPC would arrive.
        AddHandler scanner.DataEvent, Sub(sender, e)
                                          ' The scan data is read as ASCII and published as a
                                          ' barcode event, which is the path the view model hears
                                          ' scans on.
                                          EventAggregatorservice.EventService.GetEvent(Of BarcodeScannedEvent)().Publish(New BarcodeScanEventArgs With {.Label = Encoding.ASCII.GetString(scanner.ScanDataLabel), .Symbology = scanner.ScanDataType})
                                          scanner.DataEventEnabled = True
                                      End Sub
        ' This enables the first data event; after that, the handler re-enables each one.
        scanner.DataEventEnabled = True
        Try
            For Each upc In upcs
                ' Appending a line to the configured scan file is how a scan is produced.
                File.AppendAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, ConfigurationManager.AppSettings("BarcodeScanFile")), upc & vbLf)
                Assert.True(WaitFor(Function() vm.UPC = upc))
                Assert.Equal("Formula " & upc, Assert.Single(vm.Results)("Description"))
            Next
        Finally
            ' Closing releases the claim, even when an assertion fails.
            scanner.Close()
        End Try
    End Sub

    <Fact>
    Public Sub ScannedDocumentContentComesFromTheServer()
        Dim document As New DataRecord()
        document("FileName") = "proof-of-address.pdf"
        ' The content is stored as Base64. Selecting the document gives back the decoded bytes.
        document("Content") = Convert.ToBase64String({37, 80, 68, 70})
        m_Facade.Save("ScannedDocument", document)
        Dim vm As New ScannedDocumentListVM(m_Facade)

        vm.SelectedDocument = vm.Documents.Single(Function(d) d("FileName") = "proof-of-address.pdf")

        Assert.Equal(New Byte() {37, 80, 68, 70}, vm.SelectedDocumentContent)
    End Sub

    ''' <summary>Runs the message loop, where the device stand-ins read their files, until the condition holds or 5 s pass.</summary>
    Private Shared Function WaitFor(condition As Func(Of Boolean)) As Boolean
        Dim until As DateTime = DateTime.Now.AddSeconds(5)
        Do Until condition() OrElse DateTime.Now > until
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        ' The condition is tested once more after the wait, so a change in the last interval still
        ' counts.
        Return condition()
    End Function

End Class
