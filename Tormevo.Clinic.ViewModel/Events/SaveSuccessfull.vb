Imports Microsoft.Practices.Composite.Presentation.Events

Namespace Tormevo.Clinic.ViewModel.Events

    ''' <summary>Tells that a screen saved its data; the payload names what was saved.</summary>
    Public Class SaveSuccessfull
        Inherits CompositePresentationEvent(Of String)
    End Class

End Namespace
