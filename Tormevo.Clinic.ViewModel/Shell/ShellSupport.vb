Imports Microsoft.Practices.Composite.Presentation.Events

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>A piece of work with no arguments, run later on a dispatcher.</summary>
    Public Delegate Sub ParameterlessAction()

    ''' <summary>The help pages of the offline help server.</summary>
    Public NotInheritable Class Help

        ''' <summary>The page opened when a view names no help page of its own.</summary>
        Public Const Index As String = "index.htm"

    End Class

    ''' <summary>The user is active: a shown auto-log-off warning goes away (payload: whether it is shown).</summary>
    Public Class AutoLogOffWarningDisplayed
        Inherits CompositePresentationEvent(Of Boolean)
    End Class

    ''' <summary>The auto-log-off warning was closed.</summary>
    Public Class AutoLogOffWarningClosed
        Inherits CompositePresentationEvent(Of Object)
    End Class

End Namespace

Namespace Tormevo.Clinic.ViewModel.FloatingWindowEvents

    ''' <summary>A binding error message for the debug windows and the error file.</summary>
    Public Class BindingErrorEvent
        Inherits CompositePresentationEvent(Of String)
    End Class

    ''' <summary>Asks the debug windows to show their data again.</summary>
    Public Class RefreshPage
        Inherits CompositePresentationEvent(Of Boolean)
    End Class

End Namespace
