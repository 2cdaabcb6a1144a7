Imports Tormevo.Clinic.ViewModel.Events.ParticipantServices
Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' View model of the referral contact map: the addresses of the referral contacts (records
    ''' ReferralContact), read each time the Shell loads the page; Cancel goes back to the view before.
    ''' </summary>
    Public Class ReferralContactMapVM
        Inherits ViewModelBase

#Region "Fields"
        Private ReadOnly m_Facade As DataFacadeProxy
        Private m_Locations As New List(Of String)
#End Region

#Region "Constructors"
        Public Sub New()
            Me.New(DataServicesFactory.GetDataFacade())
        End Sub

        Public Sub New(facade As DataFacadeProxy)
            m_Facade = facade
            CancelCommand = New RelayCommand(Sub(p) NavigationManager.NavigateBack(Nothing))
            AddHandler PageLoaded, Sub(sender, e) LoadLocations()
        End Sub
#End Region

#Region "Properties"
        ''' <summary>One address a contact ("line 1, city, state postal code"), the map's locations.</summary>
        Public ReadOnly Property Locations As List(Of String)
            Get
                Return m_Locations
            End Get
        End Property

        Public ReadOnly Property CancelCommand As RelayCommand
#End Region

#Region "Methods"
        ''' <summary>
        ''' Reads the contacts' addresses and tells the map (ReferralMapChangedEvent, payload the
        ''' locations joined by "&amp;") that they changed.
        ''' </summary>
        Private Sub LoadLocations()
            m_Locations = m_Facade.Search("ReferralContact", New Dictionary(Of String, String)).
                Select(Function(r) String.Join(", ", {r("AddressLine1"), r("City"), (r("State") & " " & r("PostalCode")).Trim()}.Where(Function(part) Not String.IsNullOrEmpty(part)))).
                Where(Function(location) location.Length > 0).ToList()
            RaisePropertyChanged("Locations")
            EventAggregatorservice.EventService.GetEvent(Of ReferralMapChangedEvent)().Publish(String.Join("&", m_Locations))
        End Sub
#End Region

    End Class

End Namespace
