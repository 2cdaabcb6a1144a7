''' Stand-in for the Composite Application Library event type (Microsoft.Practices.Composite.Presentation.Events):
''' Publish delivers the payload to each live subscriber that passes its filter, on the thread its ThreadOption names.
Imports System.Collections.Generic
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Threading
Imports System.Windows.Threading
Imports Microsoft.Practices.Composite.Events

Namespace Microsoft.Practices.Composite.Presentation.Events

    ''' <summary>Thread on which a subscriber receives the payload.</summary>
    Public Enum ThreadOption
        PublisherThread
        UIThread
        BackgroundThread
    End Enum

    ''' <summary>An aggregated event carrying a TPayload.</summary>
    Public Class CompositePresentationEvent(Of TPayload)
        Inherits EventBase

#Region "Fields"
        Private ReadOnly m_Subscriptions As New List(Of Subscription)
#End Region

#Region "Subscribe"
        Public Function Subscribe(action As Action(Of TPayload)) As SubscriptionToken
            Return Subscribe(action, ThreadOption.PublisherThread, False, Nothing)
        End Function

        Public Function Subscribe(action As Action(Of TPayload), threadOption As ThreadOption) As SubscriptionToken
            Return Subscribe(action, threadOption, False, Nothing)
        End Function

        Public Function Subscribe(action As Action(Of TPayload), threadOption As ThreadOption, keepSubscriberReferenceAlive As Boolean) As SubscriptionToken
            Return Subscribe(action, threadOption, keepSubscriberReferenceAlive, Nothing)
        End Function

        ''' <summary>Adds a subscriber. Without keepSubscriberReferenceAlive the subscriber's object is held weakly
        ''' (a compiler-made closure is held strongly, as nothing else would keep it).</summary>
        Public Function Subscribe(action As Action(Of TPayload), threadOption As ThreadOption, keepSubscriberReferenceAlive As Boolean, filter As Predicate(Of TPayload)) As SubscriptionToken
            If action Is Nothing Then Throw New ArgumentNullException("action")
            Dim s As New Subscription With {.Token = New SubscriptionToken(), .Method = action.Method, .Option = threadOption, .Filter = filter}
            Dim target As Object = action.Target
            If keepSubscriberReferenceAlive OrElse target Is Nothing OrElse target.GetType().IsDefined(GetType(CompilerGeneratedAttribute), False) Then
                s.StrongAction = action
            Else
                s.WeakTarget = New WeakReference(target)
            End If
            SyncLock m_Subscriptions
                m_Subscriptions.Add(s)
            End SyncLock
            Return s.Token
        End Function
#End Region

#Region "Unsubscribe and Contains"
        ''' <summary>Removes the subscriptions made with this method on this object.</summary>
        Public Overloads Sub Unsubscribe(action As Action(Of TPayload))
            If action Is Nothing Then Return
            SyncLock m_Subscriptions
                m_Subscriptions.RemoveAll(Function(s) s.Matches(action))
            End SyncLock
        End Sub

        Public Overrides Sub Unsubscribe(token As SubscriptionToken)
            SyncLock m_Subscriptions
                m_Subscriptions.RemoveAll(Function(s) s.Token Is token)
            End SyncLock
        End Sub

        Public Overloads Function Contains(action As Action(Of TPayload)) As Boolean
            If action Is Nothing Then Return False
            SyncLock m_Subscriptions
                Return m_Subscriptions.Exists(Function(s) s.Matches(action))
            End SyncLock
        End Function

        Public Overrides Function Contains(token As SubscriptionToken) As Boolean
            SyncLock m_Subscriptions
                Return m_Subscriptions.Exists(Function(s) s.Token Is token)
            End SyncLock
        End Function
#End Region

#Region "Publish"
        ''' <summary>Delivers payload to every live subscriber whose filter accepts it; drops collected subscribers.</summary>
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
                Select Case s.Option
                    Case ThreadOption.BackgroundThread
                        ThreadPool.QueueUserWorkItem(Sub(state) Deliver(s, a, payload))
                    Case ThreadOption.UIThread
                        Dim d As Dispatcher = UIDispatcher
                        If d Is Nothing OrElse d.CheckAccess() Then
                            Deliver(s, a, payload)
                        Else
                            d.BeginInvoke(New Action(Sub() Deliver(s, a, payload)))
                        End If
                    Case Else
                        Deliver(s, a, payload)
                End Select
            Next
        End Sub

        Private Shared Sub Deliver(s As Subscription, a As Action(Of TPayload), payload As TPayload)
            If s.Filter Is Nothing OrElse s.Filter(payload) Then a(payload)
        End Sub
#End Region

#Region "Subscription"
        ''' <summary>One subscriber: its action (held strongly, or as a weak target plus method), thread and filter.</summary>
        Private NotInheritable Class Subscription
            Public Token As SubscriptionToken
            Public StrongAction As Action(Of TPayload)
            Public WeakTarget As WeakReference
            Public Method As MethodInfo
            Public [Option] As ThreadOption
            Public Filter As Predicate(Of TPayload)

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
