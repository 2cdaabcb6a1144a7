Imports Microsoft.Practices.Composite.Presentation.Events

Namespace Tormevo.Clinic.ViewModel.Events

    ''' <summary>
    ''' How Tab moves focus in the Shell. The values are consecutive: the Shell steps to the next one.
    ''' </summary>
    Public Enum NavigationModes
        Mouse
        Validation
        Required
        PushContext
    End Enum

    ''' <summary>Asks the navigation manager to go back to the previous view.</summary>
    Public Class NavigationManagerNavigateBackEvent
        Inherits CompositePresentationEvent(Of Object)
    End Class

    ''' <summary>Asks the Shell to show the view of the payload.</summary>
    Public Class ShellNavigateEvent
        Inherits CompositePresentationEvent(Of ShellNavigationPayload)
    End Class

    ''' <summary>True when a page load starts, False when it ends.</summary>
    Public Class PageLoading
        Inherits CompositePresentationEvent(Of Boolean)
    End Class

    Public Class SetNavigationMode
        Inherits CompositePresentationEvent(Of NavigationModes)
    End Class

    ''' <summary>Steps the navigation mode to the next one.</summary>
    Public Class SetNavigationModeNext
        Inherits CompositePresentationEvent(Of Boolean)
    End Class

    ''' <summary>An error that the Shell shows in place of the current view.</summary>
    Public Class UnhandledExceptionEvent
        Inherits CompositePresentationEvent(Of ErrorVM)
    End Class

End Namespace

Namespace Tormevo.Clinic.ViewModel.Events.ParticipantServices

    Public Class ParticipantFolderNavigateEvent
        Inherits CompositePresentationEvent(Of NavigationPayload)
    End Class

End Namespace

Namespace Tormevo.Clinic.ViewModel.Events.Vendor

    Public Class VendorNavigateEvent
        Inherits CompositePresentationEvent(Of NavigationPayload)
    End Class

End Namespace

Namespace Tormevo.Clinic.ViewModel.Events

    ''' <summary>A user has signed in; the payload is the user's record.</summary>
    Public Class UserSignedInEvent
        Inherits CompositePresentationEvent(Of Tormevo.ProxyService.DataRecord)
    End Class

End Namespace

Namespace Tormevo.Clinic.ViewModel.Events

    ''' <summary>The hot-key hints shown over the view are to be removed.</summary>
    Public Class RemoveHotkeys
        Inherits CompositePresentationEvent(Of Boolean)
    End Class

End Namespace

Namespace Tormevo.Clinic.ViewModel.Events.ParticipantServices

    ''' <summary>The locations of the referral map changed (payload: a description of the change).</summary>
    Public Class ReferralMapChangedEvent
        Inherits CompositePresentationEvent(Of String)
    End Class

End Namespace
