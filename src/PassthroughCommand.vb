' Implements a command that hands each call straight to delegates supplied from outside: an
' execute action, an optional can-execute predicate and a confirmation callback. Callers set these
' through the constructors or the three properties. A view binds to the command, which then
' invokes the ExecutionCallback or ConfirmationCallback. Because the class is a Freezable, it can
' be declared in markup and cloned by WPF.
Imports System.Windows
Imports System.Windows.Input
Imports Tormevo.Framework

Public Class PassthroughCommand
    Inherits Freezable
    Implements ICallbackCommand

    Private m_Execute As Action(Of Object)
    Private m_CanExecute As Predicate(Of Object)
    Private m_ConfirmationCallbackSource As Action(Of Object)

    Public Sub New()
        ' Installs a no-op default so a command built without a confirmation action still has one;
        ' the other constructors run this first and may then overwrite it.
        If m_ConfirmationCallbackSource Is Nothing Then
            m_ConfirmationCallbackSource = Sub(Value As Object)
                                           End Sub
        End If
    End Sub

    Public Sub New(Execute As Action(Of Object))
        Me.New()
        m_Execute = Execute
    End Sub

    Public Sub New(Execute As Action(Of Object), ConfirmationAction As Action(Of Object))
        Me.New()
        ' May be passed as Nothing; ConfirmationCallback checks for that before invoking.
        m_ConfirmationCallbackSource = ConfirmationAction
        m_Execute = Execute
    End Sub

    Public Property CanExecutePredicate As Predicate(Of Object)
        Get
            Return m_CanExecute
        End Get
        Set(value As Predicate(Of Object))
            m_CanExecute = value
        End Set
    End Property

    Public Property ConfirmationCallbackSource As Action(Of Object)
        Get
            Return m_ConfirmationCallbackSource
        End Get
        Set(value As Action(Of Object))
            m_ConfirmationCallbackSource = value
        End Set
    End Property

    Public Property ExecutionCallback As Action(Of Object) Implements ICallbackCommand.ExecutionCallback
        Get
            Return m_Execute
        End Get
        Set(value As Action(Of Object))
            m_Execute = value
        End Set
    End Property

    Public Custom Event CanExecuteChanged As EventHandler Implements ICallbackCommand.CanExecuteChanged
        AddHandler(value As EventHandler)
            ' Handlers join the global RequerySuggested event, so WPF re-evaluates CanExecute
            ' after its own input and focus changes; the empty RaiseEvent block means raising the
            ' event directly notifies nobody.
            AddHandler CommandManager.RequerySuggested, value
        End AddHandler
        RemoveHandler(value As EventHandler)
            RemoveHandler CommandManager.RequerySuggested, value
        End RemoveHandler
        RaiseEvent(sender As Object, e As EventArgs)
        End RaiseEvent
    End Event

    <DebuggerStepThrough()>
    Public Function CanExecute(parameter As Object) As Boolean Implements ICallbackCommand.CanExecute
        ' With no predicate the command is always enabled; otherwise the predicate decides, e.g.
        ' one returning False for Nothing keeps a bound button disabled until a parameter arrives.
        Return m_CanExecute Is Nothing OrElse m_CanExecute(parameter)
    End Function

    Public Sub Execute(parameter As Object) Implements ICallbackCommand.Execute
        ' ExecutionCallback must be set before this runs, because unlike ConfirmationCallback it
        ' is invoked without a Nothing check.
        ExecutionCallback.Invoke(parameter)
    End Sub

    Public Sub ConfirmationCallback(value As Object) Implements ICallbackCommand.ConfirmationCallback
        If ConfirmationCallbackSource IsNot Nothing Then
            ConfirmationCallbackSource.Invoke(value)
        End If
    End Sub

    ''' <summary>
    ''' Freezable cloning asks this for a blank instance and then copies only dependency properties,
    ''' so the delegates in plain fields are not carried over and a clone starts with just the no-op
    ''' confirmation callback.
    ''' </summary>
    Protected Overrides Function CreateInstanceCore() As Freezable
        Return New PassthroughCommand()
    End Function

End Class
