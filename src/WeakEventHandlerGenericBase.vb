Imports System.Reflection

''' <summary>
''' Wraps an event handler so that the event does not keep its target alive: Handler calls the
''' target's method while the target lives, and once it is collected calls the unregister delegate
''' to take Handler off the event.
''' </summary>
Public Class WeakEventHandlerGeneric(Of T As Class, E, H As Class)

    Private ReadOnly m_Target As WeakReference
    Private ReadOnly m_Method As MethodInfo
    Private m_Unregister As UnregisterDelegate(Of H)
    Private ReadOnly m_Handler As H

    Public Sub New(eventHandler As H, unregister As UnregisterDelegate(Of H))
        Dim original = CType(CObj(eventHandler), [Delegate])
        m_Target = New WeakReference(original.Target)
        m_Method = original.Method
        m_Unregister = unregister
        m_Handler = CType(CObj([Delegate].CreateDelegate(GetType(H), Me, GetType(WeakEventHandlerGeneric(Of T, E, H)).GetMethod("Invoke"))), H)
    End Sub

    Public Overridable ReadOnly Property Handler As H
        Get
            Return m_Handler
        End Get
    End Property

    ''' <summary>Forwards the event to the target, or unregisters once the target is gone.</summary>
    Public Sub Invoke(sender As Object, args As E)
        Dim target = TryCast(m_Target.Target, T)
        If target IsNot Nothing Then
            m_Method.Invoke(target, New Object() {sender, args})
        ElseIf m_Unregister IsNot Nothing Then
            m_Unregister(m_Handler)
            m_Unregister = Nothing
        End If
    End Sub

End Class

''' <summary>Marks the weak wrappers by the event signature they serve.</summary>
Public Interface IWeakEventHandler(Of E)
End Interface

Public Interface IWeakBaseEventHandler
End Interface

Public Interface IWeakPropertyChangedEventHandler
End Interface

Public Interface IWeakRoutedEventHandler
End Interface

Public Interface IWeakDependencyPropertyChangedEventHandler
End Interface

''' <summary>
''' Makes a handler weak: the returned handler forwards to it while its target lives.
''' </summary>
Public Module WeakEventExtensions
    <Runtime.CompilerServices.Extension()>
    Public Function MakeWeak(eventHandler As EventHandler, unregister As UnregisterDelegate(Of EventHandler)) As EventHandler
        Return New WeakBaseEventHandler(Of Object)(eventHandler, unregister).Handler
    End Function
End Module
