Imports System.Collections.ObjectModel
Imports Microsoft.Practices.Composite.Presentation.Events
Imports Tormevo.Clinic.ViewModel.Events

Namespace Tormevo.Clinic.ViewModel.Events

    Public Enum StatusMessageTypeEnum
        Information
        Warning
    End Enum

    ''' <summary>A status message for the Shell's message box.</summary>
    Public Class StatusMessageEventArgs
        Inherits EventArgs

        Public Property StatusMessageType As StatusMessageTypeEnum
        Public Property Message As String
        Public Property Time As DateTime = DateTime.Now
    End Class

    ''' <summary>Shows a status message in the Shell and keeps it in the history.</summary>
    Public Class StatusMessageEvent
        Inherits CompositePresentationEvent(Of StatusMessageEventArgs)
    End Class

End Namespace

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' Feeds the Shell's status message box one message at a time: a message that comes while another
    ''' is shown waits until the box reports the shown one complete.
    ''' </summary>
    Public Class StatusMessageBoxViewModel
        Inherits NotifyPropertyChangedBase

#Region "Fields"
        Private m_CurrentStatusMessage As StatusMessageEventArgs
        Private ReadOnly m_Waiting As New Queue(Of StatusMessageEventArgs)
#End Region

        Public Sub New()
            MessageDisplayCompleteCommand = New RelayCommand(AddressOf OnMessageDisplayComplete)
            EventAggregatorservice.EventService.GetEvent(Of StatusMessageEvent)().Subscribe(AddressOf OnStatusMessage, ThreadOption.UIThread)
        End Sub

#Region "Properties"
        ''' <summary>The message shown now; Nothing while none is.</summary>
        Public Property CurrentStatusMessage As StatusMessageEventArgs
            Get
                Return m_CurrentStatusMessage
            End Get
            Private Set(value As StatusMessageEventArgs)
                m_CurrentStatusMessage = value
                RaisePropertyChanged("CurrentStatusMessage")
            End Set
        End Property

        ''' <summary>Run by the box, with the message, when its display ends.</summary>
        Public ReadOnly Property MessageDisplayCompleteCommand As ICommand
#End Region

#Region "Methods"
        Private Sub OnStatusMessage(message As StatusMessageEventArgs)
            If m_CurrentStatusMessage Is Nothing Then
                CurrentStatusMessage = message
            Else
                m_Waiting.Enqueue(message)
            End If
        End Sub

        Private Sub OnMessageDisplayComplete(message As Object)
            CurrentStatusMessage = If(m_Waiting.Count > 0, m_Waiting.Dequeue(), Nothing)
        End Sub
#End Region

    End Class

    ''' <summary>
    ''' The status messages of this session, newest first.
    ''' </summary>
    Public Class StatusMessageHistoryViewModel
        Inherits NotifyPropertyChangedBase

        Public Sub New()
            EventAggregatorservice.EventService.GetEvent(Of StatusMessageEvent)().Subscribe(AddressOf OnStatusMessage, ThreadOption.UIThread)
        End Sub

        Public ReadOnly Property Messages As New ObservableCollection(Of StatusMessageEventArgs)

        Private Sub OnStatusMessage(message As StatusMessageEventArgs)
            Messages.Insert(0, message)
        End Sub

    End Class

End Namespace
