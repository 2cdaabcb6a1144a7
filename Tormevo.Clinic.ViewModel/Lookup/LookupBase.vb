Namespace Tormevo.Clinic.ViewModel.Lookup

    ''' <summary>
    ''' An entry of a lookup list; inactive entries stay only where they are already chosen.
    ''' </summary>
    Public MustInherit Class LookupBase
        Inherits NotifyPropertyChangedBase

        Public Property IsActive As Boolean = True

    End Class

End Namespace
