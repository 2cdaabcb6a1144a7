Namespace Tormevo.Framework

    ''' <summary>
    ''' A command whose work is handed in as callbacks: ExecutionCallback runs on Execute, and
    ''' ConfirmationCallback takes the answer of a confirmation asked before the work.
    ''' </summary>
    Public Interface ICallbackCommand
        Inherits ICommand

        Property ExecutionCallback As Action(Of Object)

        Sub ConfirmationCallback(value As Object)

    End Interface

End Namespace
