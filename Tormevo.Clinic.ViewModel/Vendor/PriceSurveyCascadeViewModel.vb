Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' Data context of PriceSurveyCascadeView, which binds no member yet (its resources only proxy
    ''' the data context).
    ''' </summary>
    Public Class PriceSurveyCascadeViewModel
        Inherits ViewModelBase
    End Class

End Namespace
