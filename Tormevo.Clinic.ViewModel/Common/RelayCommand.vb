Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' A command that runs an action with the command parameter, when its condition (if any) allows.
    ''' </summary>
    Public Class RelayCommand
        Implements ICommand

        Private ReadOnly m_Execute As Action(Of Object)
        Private ReadOnly m_CanExecute As Predicate(Of Object)

        Public Sub New(execute As Action(Of Object), Optional canExecute As Predicate(Of Object) = Nothing)
            m_Execute = execute
            m_CanExecute = canExecute
        End Sub

        Public Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged

        Public Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
            Return m_CanExecute Is Nothing OrElse m_CanExecute(parameter)
        End Function

        Public Sub Execute(parameter As Object) Implements ICommand.Execute
            If CanExecute(parameter) Then m_Execute(parameter)
        End Sub

        ''' <summary>Tells the bound controls to ask CanExecute again.</summary>
        Public Sub RaiseCanExecuteChanged()
            RaiseEvent CanExecuteChanged(Me, EventArgs.Empty)
        End Sub

    End Class

End Namespace
