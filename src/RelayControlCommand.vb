' Wraps an execute action and an optional can-execute predicate as a WPF ICommand. The action is
' required at construction and cannot be changed afterwards. CanExecuteChanged relays to
' CommandManager.RequerySuggested, so enablement refreshes on WPF's own requery cycle.
Imports System.Windows.Input

Public Class RelayControlCommand
    Implements ICommand

    Private m_Execute As Action(Of Object)
    Private m_CanExecute As Predicate(Of Object)

    Public Sub New(Execute As Action(Of Object))
        Me.New(Execute, Nothing)
    End Sub

    Public Sub New(Execute As Action(Of Object), CanExecute As Predicate(Of Object))
        ' Rejects a missing action at construction, and since m_Execute is only assigned here,
        ' Execute can call it without checking.
        If Execute Is Nothing Then
            Throw New ArgumentNullException("Execute")
        End If
        m_Execute = Execute
        m_CanExecute = CanExecute
    End Sub

    <DebuggerStepThrough()>
    Public Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
        ' A Nothing predicate means the command is always enabled; otherwise its result for the
        ' parameter decides.
        Return m_CanExecute Is Nothing OrElse m_CanExecute(parameter)
    End Function

    Public Custom Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged
        AddHandler(value As EventHandler)
            ' Attaches to the global requery event rather than keeping a handler list, which is
            ' also why the RaiseEvent block is empty.
            AddHandler CommandManager.RequerySuggested, value
        End AddHandler
        RemoveHandler(value As EventHandler)
            RemoveHandler CommandManager.RequerySuggested, value
        End RemoveHandler
        RaiseEvent(sender As Object, e As EventArgs)
        End RaiseEvent
    End Event

    Public Sub Execute(parameter As Object) Implements ICommand.Execute
        m_Execute(parameter)
    End Sub

End Class
