' Collects WPF data-binding trace output and shows each completed message in a floating debug
' window. SetTrace registers one shared listener on DataBindingSource and sets the trace level,
' and CloseTrace flushes and removes it. Write calls add fragments to a buffer until WriteLine
' completes the message. That message is then queued on the dispatcher, prefixed with the current
' page's view name, and published through the event aggregator. The window is created on the first
' error and kept in a shared field.
Imports System.Text
Imports System.Windows
Imports System.Diagnostics
Imports System.Windows.Threading
Imports Tormevo.Clinic.ViewModel
Imports Microsoft.Practices.Composite.Presentation.Events

Public Class BindingErrorTraceListener
    Inherits DefaultTraceListener

    Private Shared _Listener As BindingErrorTraceListener
    Private Shared m_Window As FloatingWindow
    Private _Message As StringBuilder

    Public Shared Sub SetTrace()
        SetTrace(SourceLevels.Error, TraceOptions.None)
    End Sub

    Public Shared Sub SetTrace(ByVal options As TraceOptions)
        SetTrace(SourceLevels.Error, options)
    End Sub

    Public Shared Sub SetTrace(ByVal level As SourceLevels, ByVal options As TraceOptions)
        ' Only the first call creates and registers the listener; later calls just change options
        ' and level, so repeated calls never add a second listener.
        If _Listener Is Nothing Then
            _Listener = New BindingErrorTraceListener
            PresentationTraceSources.DataBindingSource.Listeners.Add(_Listener)
        End If

        _Listener.TraceOutputOptions = options
        ' The level belongs to the source's shared switch, so it also applies to any other
        ' listener on DataBindingSource.
        PresentationTraceSources.DataBindingSource.Switch.Level = level
    End Sub

    Public Shared Sub CloseTrace()
        If _Listener IsNot Nothing Then
            _Listener.Flush()
            _Listener.Close()
            PresentationTraceSources.DataBindingSource.Listeners.Remove(_Listener)
            ' Clearing the field lets a later SetTrace register a new listener.
            _Listener = Nothing
        End If
    End Sub

    Private Sub New()
        _Message = New StringBuilder
    End Sub

    Public Overrides Sub Write(ByVal message As String)
        _Message.Append(message)
        Console.WriteLine(message)
    End Sub

    Public Overrides Sub WriteLine(ByVal message As String)
        _Message.Append(message)
        Dim FullMessage = _Message.ToString
        ' Emptying the buffer here makes the next message start fresh.
        _Message.Length = 0
        ' BeginInvoke defers the window and event work until after the trace call returns.
        Dispatcher.CurrentDispatcher.BeginInvoke(
            New ParameterlessAction(
            Sub()
                Dim ViewName As String
                Try
                    If NavigationManager.CurrentPage IsNot Nothing Then
                        ViewName = NavigationManager.CurrentPage.View
                    Else
                        ViewName = ""
                    End If
                Catch ex As Exception
                    ViewName = ""
                End Try

                Dim DebugInfo = "CurrentPage.View=" & ViewName & ";" & FullMessage

                ' Only the first error creates and shows the window; later errors reuse it.
                If m_Window Is Nothing Then
                    m_Window = New FloatingWindow
                    m_Window.MainContent.Content = New DebugWindow
                    m_Window.Show()
                End If

                ' The error text goes to subscribers such as DebugWindow; RefreshPage follows with
                ' True.
                EventAggregatorservice.EventService.GetEvent(Of FloatingWindowEvents.BindingErrorEvent)().Publish(DebugInfo)
                EventAggregatorservice.EventService.GetEvent(Of FloatingWindowEvents.RefreshPage)().Publish(True)
            End Sub))


    End Sub
End Class
