Namespace Tormevo.Framework

    ''' <summary>
    ''' A view that the view factory may keep and hand out again.
    ''' </summary>
    Public Interface IView
        Property IsCachable As Boolean
    End Interface

End Namespace
