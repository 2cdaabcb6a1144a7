Imports System.IO
Imports HealthOMeterV2Scales
Imports Tormevo.Clinic.ViewModel
Imports Tormevo.Framework
Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy
Imports Xunit

''' <summary>
''' The view-model side of the device jobs, through the events their controls publish and answer.
''' </summary>
Public Class DeviceTests
    Implements IClassFixture(Of StandInServerFixture)

    Private ReadOnly m_Facade As DataFacadeProxy

    Public Sub New(fixture As StandInServerFixture)
        m_Facade = fixture.Facade
    End Sub

    <Fact>
    Public Sub ScaleReadingReachesTheViewModel()
        Dim vm As New ScaleReadingVM()
        Dim scaleEvent = EventAggregatorservice.EventService.GetEvent(Of HealthOMeterValuesChangedEvent)()

        scaleEvent.Publish(New ScaleReading(12.4D))
        Assert.Equal(12.4D, vm.Weight)

        scaleEvent.Publish(New ScaleReading(ScaleErrors.NoScaleAtCOMPortMinusOne))
        Assert.Null(vm.Weight)
        Assert.NotNull(vm.Message)
    End Sub

    <Fact>
    Public Sub SavedSignatureGoesToTheServerAndItsFileIsRemoved()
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
                e.Callback(New SignaturePadResponseEventArgs(True, e.ParamString))
            End Sub
        Dim saveEvent = EventAggregatorservice.EventService.GetEvent(Of SignaturePadSaveToFileEvent)()
        saveEvent.Subscribe(pad)
        Try
            Dim vm As New SignatureVM(m_Facade)
            vm.SaveCommand.Execute(Nothing)

            Dim saved As DataRecord = m_Facade.GetRecord("Signature", vm.SavedSignatureId)
            Assert.Equal(jpeg, Convert.FromBase64String(saved("Image")))
            Using store = FileStorage.GetIsolatedStorageFile()
                Assert.False(store.FileExists(written))
            End Using
        Finally
            saveEvent.Unsubscribe(pad)
        End Try
    End Sub

    <Fact>
    Public Sub FailedSignatureSaveShowsThePadsReason()
        Dim saveEvent = EventAggregatorservice.EventService.GetEvent(Of SignaturePadSaveToFileEvent)()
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
    Public Sub ScannedBarcodeFindsItsUPC()
        Dim upc As New DataRecord()
        upc("UPC") = "070074640709"
        upc("Description") = "Infant formula 12.4 oz"
        m_Facade.Save("UPC", upc)
        Dim vm As New UPCSearchCriteriaVM(m_Facade)

        EventAggregatorservice.EventService.GetEvent(Of BarcodeScannedEvent)().Publish(New BarcodeScanEventArgs With {.Label = "070074640709", .Symbology = "Upca"})

        Assert.Equal("070074640709", vm.UPC)
        Assert.Equal("Infant formula 12.4 oz", Assert.Single(vm.Results)("Description"))
    End Sub

    <Fact>
    Public Sub ScannedDocumentContentComesFromTheServer()
        Dim document As New DataRecord()
        document("FileName") = "proof-of-address.pdf"
        document("Content") = Convert.ToBase64String({37, 80, 68, 70})
        m_Facade.Save("ScannedDocument", document)
        Dim vm As New ScannedDocumentListVM(m_Facade)

        vm.SelectedDocument = vm.Documents.Single(Function(d) d("FileName") = "proof-of-address.pdf")

        Assert.Equal(New Byte() {37, 80, 68, 70}, vm.SelectedDocumentContent)
    End Sub

End Class
