Imports Microsoft.Practices.Composite.Presentation.Events
Imports Tormevo.Clinic.ViewModel
Imports Tormevo.Clinic.ViewModel.Events

''' <summary>
''' Shows the message boxes that view models ask for through ViewModelBase.ShowMessageBox, and
''' tells them the button pressed. The box shows after the asking call has returned.
''' </summary>
Module MessageBoxPresenter

    Private m_IsAttached As Boolean

    ''' <summary>Starts listening for message box requests (once).</summary>
    Public Sub Attach()
        If m_IsAttached Then Return
        m_IsAttached = True
        EventAggregatorservice.EventService.GetEvent(Of ShowMessageBoxEvent)().Subscribe(AddressOf Present, ThreadOption.PublisherThread, True)
    End Sub

    Private Sub Present(request As MessageBoxRequest)
        Application.Current.Dispatcher.BeginInvoke(
            Sub()
                Dim defaultResult As MessageBoxResult = If(request.DefaultToNo, MessageBoxResult.No, MessageBoxResult.None)
                Dim owner As Window = Application.Current.MainWindow
                Dim result As MessageBoxResult
                If request.IsApplicationModal AndAlso owner IsNot Nothing Then
                    result = MessageBox.Show(owner, request.Message, request.Title, request.Button, request.Image, defaultResult)
                Else
                    result = MessageBox.Show(request.Message, request.Title, request.Button, request.Image, defaultResult)
                End If
                request.Close(result)
            End Sub)
    End Sub

End Module
