Imports Microsoft.Practices.Composite.Presentation.Events
Imports Tormevo.Clinic.ViewModel.Events.ParticipantServices
Imports Tormevo.Clinic.ViewModel.Events.Vendor

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' View model of a shell inside the Shell page: shows the navigations its event brings.
    ''' </summary>
    Public MustInherit Class HostedShellBase(Of TNavigateEvent As {CompositePresentationEvent(Of NavigationPayload), New})
        Inherits ViewModelBase

        Private m_ShellNavigationPayload As NavigationPayload

        Protected Sub New()
            EventAggregatorservice.EventService.GetEvent(Of TNavigateEvent)().Subscribe(AddressOf OnNavigate, ThreadOption.UIThread)
        End Sub

        ''' <summary>The view the shell shows; setting it makes the shell show it.</summary>
        Public Property ShellNavigationPayload As NavigationPayload
            Get
                Return m_ShellNavigationPayload
            End Get
            Set(value As NavigationPayload)
                m_ShellNavigationPayload = value
                RaisePropertyChanged("ShellNavigationPayload")
            End Set
        End Property

        Private Sub OnNavigate(payload As NavigationPayload)
            ShellNavigationPayload = payload
        End Sub

    End Class

    ''' <summary>View model of the vendor shell.</summary>
    Public Class VendorShell
        Inherits HostedShellBase(Of VendorNavigateEvent)
    End Class

    ''' <summary>View model of the participant folder shell.</summary>
    Public Class ParticipantFolderShellVM
        Inherits HostedShellBase(Of ParticipantFolderNavigateEvent)
    End Class

End Namespace
