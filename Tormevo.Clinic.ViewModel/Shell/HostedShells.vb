Imports Microsoft.Practices.Composite.Presentation.Events
Imports Tormevo.Clinic.ViewModel.Events.ParticipantServices
Imports Tormevo.Clinic.ViewModel.Events.Vendor
Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy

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
                OnNavigated()
            End Set
        End Property

        Private Sub OnNavigate(payload As NavigationPayload)
            ShellNavigationPayload = payload
        End Sub

        ''' <summary>Runs after each view is set to be shown.</summary>
        Protected Overridable Sub OnNavigated()
        End Sub

    End Class

    ''' <summary>View model of the vendor shell.</summary>
    Public Class VendorShell
        Inherits HostedShellBase(Of VendorNavigateEvent)
    End Class

    ''' <summary>
    ''' View model of the participant folder shell; its header shows the participant of the open
    ''' visit (whose screens the folder shows) and the members of that participant's family.
    ''' </summary>
    Public Class ParticipantFolderShellVM
        Inherits HostedShellBase(Of ParticipantFolderNavigateEvent)

#Region "Fields"
        Private ReadOnly m_Facade As DataFacadeProxy
#End Region

        Public Sub New()
            Me.New(DataServicesFactory.GetDataFacade())
        End Sub

        Public Sub New(facade As DataFacadeProxy)
            m_Facade = facade
        End Sub

#Region "Properties"
        ''' <summary>
        ''' The participant shown (fields named as the header icon's properties, with FirstName,
        ''' LastName and FamilyId); Nothing while no visit is open.
        ''' </summary>
        Public Property Participant As DataRecord

        ''' <summary>The participants sharing the participant's FamilyId.</summary>
        Public Property FamilyMembers As New List(Of DataRecord)

        Public ReadOnly Property ParticipantName As String
            Get
                Return If(Participant Is Nothing, Nothing, (Participant("FirstName") & " " & Participant("LastName")).Trim())
            End Get
        End Property
#End Region

#Region "Methods"
        ''' <summary>Reads the open visit's participant and family each time a screen opens in the folder.</summary>
        Protected Overrides Sub OnNavigated()
            Dim visit As DataRecord = m_Facade.Search("Visit", Criteria("Status", "Open")).LastOrDefault()
            Participant = If(visit Is Nothing, Nothing, m_Facade.GetRecord("Participant", visit("ParticipantId")))
            Dim familyId As String = If(Participant Is Nothing, Nothing, Participant("FamilyId"))
            FamilyMembers = If(String.IsNullOrEmpty(familyId), New List(Of DataRecord), m_Facade.Search("Participant", Criteria("FamilyId", familyId)))
            RaisePropertyChanged("Participant", "ParticipantName", "FamilyMembers")
        End Sub
#End Region

    End Class

End Namespace
