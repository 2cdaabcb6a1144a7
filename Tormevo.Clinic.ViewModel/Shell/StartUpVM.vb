Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' Starts what the program needs before the Shell opens.
    ''' </summary>
    Public Class StartUpVM
        Inherits ViewModelBase

        ''' <summary>Starts the navigation manager, so Back from the host returns to the previous view.</summary>
        Public Sub New()
            NavigationManager.Start()
        End Sub

    End Class

End Namespace
