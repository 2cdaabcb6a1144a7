Imports System.Windows.Threading
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Logging

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' An error to show the user: its message, the id of its log entry and the exception.
    ''' </summary>
    Public Class ErrorVM
        Inherits ViewModelBase

#Region "Properties"
        Public Property Message As String
        Public Property LogId As String
        Public Property Exception As Exception
#End Region

#Region "Methods"
        ''' <summary>
        ''' Logs an exception that reached the dispatcher, shows it and keeps the program running.
        ''' </summary>
        Public Shared Sub HandleApplicationExceptions(sender As Object, e As DispatcherUnhandledExceptionEventArgs)
            Dim logId As String = Logs.TormevoUnhandledException.Log(e.Exception, NavModules.None)
            DisplayException(e.Exception.Message, logId, e.Exception)
            e.Handled = True
        End Sub

        ''' <summary>
        ''' Shows the error in the Shell; before the Shell exists, in a message box. Without a message
        ''' the exception's own message is shown.
        ''' </summary>
        Public Shared Sub DisplayException(message As String, logId As String, ex As Exception)
            Dim errorVM As New ErrorVM With {.Message = If(message, ex?.Message), .LogId = logId, .Exception = ex}
            If Shell.UIDispatcher Is Nothing Then
                ShowInMessageBox(errorVM)
            Else
                EventAggregatorservice.EventService.GetEvent(Of UnhandledExceptionEvent)().Publish(errorVM)
            End If
        End Sub

        Private Shared Sub ShowInMessageBox(errorVM As ErrorVM)
            MessageBox.Show(String.Format("{0}{1}Log entry: {2}", errorVM.Message, Environment.NewLine, errorVM.LogId), "Tormevo Error", MessageBoxButton.OK, MessageBoxImage.Error)
        End Sub
#End Region

    End Class

End Namespace
