''' <summary>
''' Typed wrapper over WeakEventHandlerGeneric for EventHandler(Of E) delegates. The constructor
''' forwards the handler and its unregister callback to the base, and Handler returns the base's
''' delegate.
''' </summary>
Public Class WeakEventHandler(Of T As Class, E As EventArgs)
    Inherits WeakEventHandlerGeneric(Of T, E, EventHandler(Of E))
    Implements IWeakEventHandler(Of E)
    Public Sub New(eventHandler As EventHandler(Of E), unregister As UnregisterDelegate(Of EventHandler(Of E)))
        MyBase.New(eventHandler, unregister)
    End Sub


    Public Overrides ReadOnly Property Handler As EventHandler(Of E)
        Get
            Return MyBase.Handler
        End Get
    End Property
End Class
