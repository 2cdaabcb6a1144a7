''' Stand-in for the Composite Application Library event type (Microsoft.Practices.Composite.Presentation.Events):
''' Publish delivers the payload to each live subscriber, on the thread its ThreadOption names.
Imports System.Collections.Generic
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Windows.Threading
Imports Microsoft.Practices.Composite.Events

Namespace Microsoft.Practices.Composite.Presentation.Events

    ''' <summary>Thread on which a subscriber receives the payload.</summary>
    Public Enum ThreadOption
        PublisherThread
        UIThread
    End Enum

    ''' <summary>An aggregated event carrying a TPayload.</summary>
    Public Class CompositePresentationEvent(Of TPayload)
        Inherits EventBase

#Region "Fields"
        Private ReadOnly m_Subscriptions As New List(Of Subscription)
#End Region

#Region "Subscribe"
        ''' <summary>Adds a subscriber that receives the payload on the publishing thread.</summary>
        Public Sub Subscribe(action As Action(Of TPayload))
            Subscribe(action, ThreadOption.PublisherThread, False)
        End Sub

        ''' <summary>Adds a subscriber that receives the payload on the thread the option names.</summary>
        Public Sub Subscribe(action As Action(Of TPayload), threadOption As ThreadOption)
            Subscribe(action, threadOption, False)
        End Sub

        ''' <summary>Adds a subscriber. Without keepSubscriberReferenceAlive the subscriber's object is held weakly
        ''' (a compiler-made closure is held strongly, as nothing else would keep it).</summary>
        Public Sub Subscribe(action As Action(Of TPayload), threadOption As ThreadOption, keepSubscriberReferenceAlive As Boolean)
            If action Is Nothing Then Throw New ArgumentNullException("action")
            Dim s As New Subscription With {.Method = action.Method, .Option = threadOption}
            Dim target As Object = action.Target
            If keepSubscriberReferenceAlive OrElse target Is Nothing OrElse target.GetType().IsDefined(GetType(CompilerGeneratedAttribute), False) Then
                s.StrongAction = action
            Else
                s.WeakTarget = New WeakReference(target)
            End If
            SyncLock m_Subscriptions
                m_Subscriptions.Add(s)
            End SyncLock
        End Sub
#End Region

#Region "Unsubscribe"
        ''' <summary>Removes the subscriptions made with this method on this object.</summary>
        Public Sub Unsubscribe(action As Action(Of TPayload))
            If action Is Nothing Then Return
            SyncLock m_Subscriptions
                m_Subscriptions.RemoveAll(Function(s) s.Matches(action))
            End SyncLock
        End Sub
#End Region

#Region "Publish"
        ''' <summary>Delivers payload to every live subscriber; drops collected subscribers.</summary>
        Public Sub Publish(payload As TPayload)
            Dim targets As New List(Of KeyValuePair(Of Subscription, Action(Of TPayload)))
            SyncLock m_Subscriptions
                m_Subscriptions.RemoveAll(Function(s) s.GetAction() Is Nothing)
                For Each s As Subscription In m_Subscriptions
                    Dim a As Action(Of TPayload) = s.GetAction()
                    If a IsNot Nothing Then targets.Add(New KeyValuePair(Of Subscription, Action(Of TPayload))(s, a))
                Next
            End SyncLock
            For Each pair In targets
                Dim s As Subscription = pair.Key
                Dim a As Action(Of TPayload) = pair.Value
                Dim d As Dispatcher = UIDispatcher
                If s.Option = ThreadOption.UIThread AndAlso d IsNot Nothing AndAlso Not d.CheckAccess() Then
                    d.BeginInvoke(New Action(Sub() a(payload)))
                Else
                    a(payload)
                End If
            Next
        End Sub
#End Region

#Region "Subscription"
        ''' <summary>One subscriber: its action (held strongly, or as a weak target plus method) and thread.</summary>
        Private NotInheritable Class Subscription
            Public StrongAction As Action(Of TPayload)
            Public WeakTarget As WeakReference
            Public Method As MethodInfo
            Public [Option] As ThreadOption

            ''' <summary>The action to call, or Nothing when its object has been collected.</summary>
            Public Function GetAction() As Action(Of TPayload)
                If StrongAction IsNot Nothing Then Return StrongAction
                Dim target As Object = WeakTarget.Target
                If target Is Nothing Then Return Nothing
                Return DirectCast([Delegate].CreateDelegate(GetType(Action(Of TPayload)), target, Method), Action(Of TPayload))
            End Function

            Public Function Matches(action As Action(Of TPayload)) As Boolean
                If StrongAction IsNot Nothing Then Return StrongAction.Equals(action)
                Return Method.Equals(action.Method) AndAlso WeakTarget.Target Is action.Target
            End Function
        End Class
#End Region

    End Class

End Namespace
