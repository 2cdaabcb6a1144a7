''' Stand-in for the Composite Application Library event aggregator (Microsoft.Practices.Composite.Events):
''' one shared event object per event type, handed out by GetEvent, with the Dispatcher of the creating thread.
Imports System.Collections.Generic
Imports System.Threading
Imports System.Windows.Threading

Namespace Microsoft.Practices.Composite.Events

    ''' <summary>Hands out one instance of each event type.</summary>
    Public Interface IEventAggregator
        Function GetEvent(Of TEvent As {EventBase, New})() As TEvent
    End Interface

    ''' <summary>Keeps one event object per event type; each event delivers UIThread subscriptions through the
    ''' Dispatcher of the thread that created the aggregator (or the event, when the aggregator had none).</summary>
    Public Class EventAggregator
        Implements IEventAggregator

#Region "Fields"
        Private ReadOnly m_Events As New Dictionary(Of Type, EventBase)
        Private ReadOnly m_Dispatcher As Dispatcher = Dispatcher.FromThread(Thread.CurrentThread)
#End Region

#Region "Methods"
        ''' <summary>Returns the single instance of TEvent, creating it on first use.</summary>
        Public Function GetEvent(Of TEvent As {EventBase, New})() As TEvent Implements IEventAggregator.GetEvent
            SyncLock m_Events
                Dim existing As EventBase = Nothing
                If m_Events.TryGetValue(GetType(TEvent), existing) Then Return DirectCast(existing, TEvent)
                Dim created As New TEvent()
                If m_Dispatcher IsNot Nothing Then created.UIDispatcher = m_Dispatcher
                m_Events.Add(GetType(TEvent), created)
                Return created
            End SyncLock
        End Function
#End Region

    End Class

    ''' <summary>Base of all aggregated events: holds the Dispatcher used for UIThread delivery.</summary>
    Public MustInherit Class EventBase

#Region "Fields"
        Private m_UIDispatcher As Dispatcher = Dispatcher.FromThread(Thread.CurrentThread)
#End Region

#Region "Properties"
        ''' <summary>Dispatcher for UIThread subscriptions; Nothing means deliver on the publishing thread.</summary>
        Friend Property UIDispatcher As Dispatcher
            Get
                Return m_UIDispatcher
            End Get
            Set(value As Dispatcher)
                m_UIDispatcher = value
            End Set
        End Property
#End Region

    End Class

End Namespace
