Imports Microsoft.Practices.Composite.Presentation.Events

Namespace Tormevo.Clinic.ViewModel.Events

    ''' <summary>A participant's data was saved (payload: the participant's id).</summary>
    Public Class SaveSuccessfull
        Inherits CompositePresentationEvent(Of String)
    End Class

End Namespace
