Imports Microsoft.Practices.Composite.Presentation.Events
Imports Tormevo.Clinic.ViewModel.Events

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' Sends the Shell to a view and keeps the views shown before it, so Back can return to them.
    ''' </summary>
    Public NotInheritable Class NavigationManager

#Region "Fields"
        Private Shared ReadOnly m_History As New Stack(Of ShellNavigationPayload)
        Private Shared m_IsStarted As Boolean
#End Region

#Region "Properties"
        ''' <summary>The navigation shown now; Nothing before the first one.</summary>
        Public Shared Property CurrentPage As ShellNavigationPayload
#End Region

#Region "Methods"
        ''' <summary>Listens for Back from the host.</summary>
        Public Shared Sub Start()
            If m_IsStarted Then Return
            m_IsStarted = True
            EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent)().Subscribe(AddressOf NavigateBack, ThreadOption.UIThread)
        End Sub

        ''' <summary>Shows the view of the payload; the view shown now goes on the Back history.</summary>
        Public Shared Sub Navigate(payload As ShellNavigationPayload)
            If CurrentPage IsNot Nothing Then m_History.Push(CurrentPage)
            Show(payload)
        End Sub

        ''' <summary>Shows the view shown before the current one, if any.</summary>
        Public Shared Sub NavigateBack(payload As Object)
            If m_History.Count = 0 Then Return
            Dim previous As ShellNavigationPayload = m_History.Pop()
            Show(New ShellNavigationPayload With {.Destination = previous.Destination, .DataContext = previous.DataContext, .Shell = previous.Shell, .IsDataContextNewObject = False})
        End Sub

        ''' <summary>Turns the Shell's spinner on; the Shell turns it off once the view is shown.</summary>
        Private Shared Sub Show(payload As ShellNavigationPayload)
            CurrentPage = payload
            EventAggregatorservice.EventService.GetEvent(Of PageLoading)().Publish(True)
            EventAggregatorservice.EventService.GetEvent(Of ShellNavigateEvent)().Publish(payload)
        End Sub
#End Region

    End Class

End Namespace
