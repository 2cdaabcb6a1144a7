Imports Microsoft.Practices.Composite.Presentation.Events

Namespace Tormevo.Clinic.ViewModel.Events

    ''' <summary>Published after a save went through; the payload names what was saved.</summary>
    Public Class SaveSuccessfull
        Inherits CompositePresentationEvent(Of String)
    End Class

End Namespace
