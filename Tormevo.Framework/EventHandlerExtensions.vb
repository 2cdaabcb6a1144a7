Imports System.Reflection
Imports System.Runtime.CompilerServices

Namespace Tormevo.Framework

    ''' <summary>
    ''' Weak event subscriptions: the event source does not keep the handler's owner alive.
    ''' </summary>
    Public Module EventHandlerExtensions

        ''' <summary>
        ''' A handler that calls the given one only while its owner lives. The first event after the
        ''' owner has been collected removes the weak handler through unregister.
        ''' </summary>
        <Extension()>
        Public Function MakeWeak(handler As EventHandler, unregister As Action(Of EventHandler)) As EventHandler
            If handler.Target Is Nothing Then Return handler
            Dim owner As New WeakReference(handler.Target)
            Dim method As MethodInfo = handler.Method
            Dim weakHandler As EventHandler = Nothing
            weakHandler = Sub(sender As Object, e As EventArgs)
                              Dim target As Object = owner.Target
                              If target Is Nothing Then
                                  If unregister IsNot Nothing Then unregister(weakHandler)
                              Else
                                  method.Invoke(target, New Object() {sender, e})
                              End If
                          End Sub
            Return weakHandler
        End Function

    End Module

End Namespace
