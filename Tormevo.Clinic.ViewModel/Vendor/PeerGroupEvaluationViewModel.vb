Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' Data context of PeerGroupEvaluationView. The view binds no member yet; its cursor shows the
    ''' wait cursor while it has no data context.
    ''' </summary>
    Public Class PeerGroupEvaluationViewModel
        Inherits ViewModelBase
    End Class

End Namespace
