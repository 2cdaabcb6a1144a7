Imports Microsoft.Practices.Composite.Events

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' The one event aggregator through which views and view models talk.
    ''' </summary>
    Public NotInheritable Class EventAggregatorservice

        Public Shared ReadOnly Property EventService As IEventAggregator = New EventAggregator()

    End Class

End Namespace
