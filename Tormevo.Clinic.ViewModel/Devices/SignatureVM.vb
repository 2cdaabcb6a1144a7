Imports System.IO
Imports Tormevo.Framework
Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' View model of the signature screen: drives the signature pad view through its events and
    ''' saves the captured signature (a JPEG) through the data server as a Signature record.
    ''' </summary>
    Public Class SignatureVM
        Inherits ViewModelBase

#Region "Fields"
        Private ReadOnly m_Facade As DataFacadeProxy
        Private m_Message As String
        Private m_SavedSignatureId As String
#End Region

        Public Sub New()
            Me.New(DataServicesFactory.GetDataFacade())
        End Sub

        Public Sub New(facade As DataFacadeProxy)
            m_Facade = facade
            OpenPadCommand = New RelayCommand(AddressOf OpenPad)
            ClearCommand = New RelayCommand(AddressOf Clear)
            SaveCommand = New RelayCommand(AddressOf Save)
        End Sub

#Region "Properties"
        Public ReadOnly Property OpenPadCommand As RelayCommand
        Public ReadOnly Property ClearCommand As RelayCommand
        Public ReadOnly Property SaveCommand As RelayCommand

        ''' <summary>What the pad or the save last reported.</summary>
        Public Property Message As String
            Get
                Return m_Message
            End Get
            Set(value As String)
                m_Message = value
                RaisePropertyChanged("Message")
            End Set
        End Property

        ''' <summary>Id of the Signature record saved last.</summary>
        Public Property SavedSignatureId As String
            Get
                Return m_SavedSignatureId
            End Get
            Set(value As String)
                m_SavedSignatureId = value
                RaisePropertyChanged("SavedSignatureId")
            End Set
        End Property
#End Region

#Region "Methods"
        Public Sub OpenPad(parameter As Object)
            EventAggregatorservice.EventService.GetEvent(Of SignaturePadOpenConnectionEvent)().Publish(
                New SignaturePadRequestEventArgs With {.Callback = AddressOf OnPadOpened})
        End Sub

        Private Sub OnPadOpened(response As SignaturePadResponseEventArgs)
            Message = If(response.Success, Nothing, If(response.Message, "The signature pad did not answer."))
        End Sub

        Public Sub Clear(parameter As Object)
            EventAggregatorservice.EventService.GetEvent(Of SignaturePadClearEvent)().Publish(Nothing)
        End Sub

        ''' <summary>Asks the pad view to write the signature to a temporary file in isolated storage.</summary>
        Public Sub Save(parameter As Object)
            Dim filePath As String = "Tormevo\Temp\Signature" & Guid.NewGuid().ToString("N") & ".jpg"
            EventAggregatorservice.EventService.GetEvent(Of SignaturePadSaveToFileEvent)().Publish(
                New SignaturePadRequestEventArgs With {.ParamString = filePath, .Callback = AddressOf OnSignatureSaved})
        End Sub

        ''' <summary>
        ''' The pad view wrote the file (the reply names it) or says why not: the file's bytes go to the
        ''' server, the temporary file is deleted and the pad is closed.
        ''' </summary>
        Private Sub OnSignatureSaved(response As SignaturePadResponseEventArgs)
            If Not response.Success Then
                Message = response.Message
                Return
            End If
            Dim image As Byte()
            Using store = FileStorage.GetIsolatedStorageFile()
                Using file = store.OpenFile(response.Message, FileMode.Open, FileAccess.Read), buffer As New MemoryStream()
                    file.CopyTo(buffer)
                    image = buffer.ToArray()
                End Using
                store.DeleteFile(response.Message)
            End Using
            Dim record As New DataRecord
            record("Image") = Convert.ToBase64String(image)
            record("SignedOn") = DateTime.Now.ToString("o")
            If LoginVM.CurrentUser IsNot Nothing Then record("SignedBy") = LoginVM.CurrentUser.Id
            SavedSignatureId = m_Facade.Save("Signature", record).Id
            Message = "The signature is saved."
            EventAggregatorservice.EventService.GetEvent(Of SignaturePadCloseConnectionEvent)().Publish(Nothing)
        End Sub
#End Region

    End Class

End Namespace
