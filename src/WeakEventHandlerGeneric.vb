' Four thin wrappers over WeakEventHandlerGeneric, one each for the plain EventHandler,
' PropertyChangedEventHandler, RoutedEventHandler and DependencyPropertyChangedEventHandler
' delegate kinds. Each constructor hands its delegate and an unregister callback of the same
' delegate type straight to the base. Each Handler override returns the base's delegate unchanged,
' so all storage and unregistering behavior lives in the base class. The separate classes let each
' one carry its own interface for that delegate kind.
Imports System.ComponentModel
Imports System.Windows

''' <summary>
''' Uses EventArgs as the argument type because the plain EventHandler delegate takes EventArgs.
''' </summary>
Public Class WeakBaseEventHandler(Of T As Class)
    Inherits WeakEventHandlerGeneric(Of T, EventArgs, EventHandler)
    Implements IWeakBaseEventHandler
    Public Sub New(eventHandler As EventHandler, unregister As UnregisterDelegate(Of EventHandler))
        MyBase.New(eventHandler, unregister)
    End Sub


    Public Overrides ReadOnly Property Handler As EventHandler
        Get
            Return MyBase.Handler
        End Get
    End Property
End Class
Public Class WeakPropertyChangeHandler(Of T As Class)
    Inherits WeakEventHandlerGeneric(Of T, PropertyChangedEventArgs, PropertyChangedEventHandler)
    Implements IWeakPropertyChangedEventHandler
    Public Sub New(eventHandler As PropertyChangedEventHandler, unregister As UnregisterDelegate(Of PropertyChangedEventHandler))
        MyBase.New(eventHandler, unregister)
    End Sub


    Public Overrides ReadOnly Property Handler As PropertyChangedEventHandler
        Get
            Return MyBase.Handler
        End Get
    End Property
End Class
Public Class WeakRoutedEventHandler(Of T As Class)
    Inherits WeakEventHandlerGeneric(Of T, RoutedEventArgs, RoutedEventHandler)
    Implements IWeakRoutedEventHandler
    Public Sub New(eventHandler As RoutedEventHandler, unregister As UnregisterDelegate(Of  RoutedEventHandler))
        MyBase.New(eventHandler, unregister)
    End Sub


    Public Overrides ReadOnly Property Handler As RoutedEventHandler
        Get
            Return MyBase.Handler
        End Get
    End Property
End Class
''' <summary>
''' The event data type argument is RoutedEventArgs, as in WeakRoutedEventHandler, while the wrapped
''' delegate is DependencyPropertyChangedEventHandler.
''' </summary>
Public Class WeakDependencyPropertyChangedEventHandler(Of T As Class)
    Inherits WeakEventHandlerGeneric(Of T, RoutedEventArgs, DependencyPropertyChangedEventHandler)
    Implements IWeakDependencyPropertyChangedEventHandler
    Public Sub New(eventHandler As DependencyPropertyChangedEventHandler , unregister As UnregisterDelegate(Of DependencyPropertyChangedEventHandler))
        MyBase.New(eventHandler, unregister)
    End Sub


    Public Overrides ReadOnly Property Handler As DependencyPropertyChangedEventHandler
        Get
            Return MyBase.Handler
        End Get
    End Property
End Class
