Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy

Namespace Global.Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' The new family screen (applicant view): the family's address with the state and county lists,
    ''' clearing the address, and checking in every participant stored at that address.
    ''' </summary>
    Public Class NewFamilyVM
        Inherits ViewModelBase

#Region "Fields"
        Private ReadOnly m_Facade As DataFacadeProxy
        Private m_Current As New FamilyAddress
#End Region

        Public Sub New()
            Me.New(DataServicesFactory.GetDataFacade())
        End Sub

        Public Sub New(facade As DataFacadeProxy)
            m_Facade = facade
            States = m_Facade.GetReferenceList("State").Select(Function(r) New With {.Key = r.Code, .Association = r.Description}).ToList()
            Counties = m_Facade.GetReferenceList("County").Select(Function(r) New With {.Key = r.Code, .Name = r.Description}).ToList()
            ClearAddressCommand = New RelayCommand(Sub(p) Current = New FamilyAddress)
            CheckInbyAddressCommand = New RelayCommand(Sub(p) CheckInByAddress(DirectCast(p, FamilyAddress)))
        End Sub

#Region "Properties"
        ''' <summary>The address being entered.</summary>
        Public Property Current As FamilyAddress
            Get
                Return m_Current
            End Get
            Set(value As FamilyAddress)
                m_Current = value
                RaisePropertyChanged("Current")
            End Set
        End Property

        ''' <summary>States as Key (code) and Association (name).</summary>
        Public ReadOnly Property States As IEnumerable
        ''' <summary>Counties as Key (code) and Name.</summary>
        Public ReadOnly Property Counties As IEnumerable
        Public ReadOnly Property IsEditable As Boolean = True
        Public ReadOnly Property ClearAddressCommand As RelayCommand
        Public ReadOnly Property CheckInbyAddressCommand As RelayCommand
#End Region

#Region "Methods"
        ''' <summary>
        ''' Marks every participant stored at the address (street, city, zip) as checked in and
        ''' returns how many; an address without a street checks in no one.
        ''' </summary>
        Public Function CheckInByAddress(address As FamilyAddress) As Integer
            If String.IsNullOrWhiteSpace(address.Address1) Then
                ShowStatus(StatusMessageTypeEnum.Warning, "Enter the address to check in at.")
                Return 0
            End If
            Dim criteria As New Dictionary(Of String, String) From {{"Address1", address.Address1}, {"City", address.City}, {"Zip", address.Zip}}
            Dim participants As List(Of DataRecord) = m_Facade.Search("Participant", criteria)
            For Each participant As DataRecord In participants
                participant("CheckedIn") = "True"
                participant("CheckInTime") = DateTime.Now.ToString("s")
                m_Facade.Save("Participant", participant)
            Next
            EventAggregatorservice.EventService.GetEvent(Of SaveSuccessfull)().Publish("Participant")
            ShowStatus(StatusMessageTypeEnum.Information, String.Format("{0} participant(s) checked in at this address.", participants.Count))
            Return participants.Count
        End Function

        Private Shared Sub ShowStatus(messageType As StatusMessageTypeEnum, message As String)
            EventAggregatorservice.EventService.GetEvent(Of StatusMessageEvent)().Publish(New StatusMessageEventArgs With {.StatusMessageType = messageType, .Message = message})
        End Sub
#End Region

    End Class

    ''' <summary>A family's address as the address entry fields show it.</summary>
    Public Class FamilyAddress
        Public Property Address1 As String
        Public Property Address2 As String
        Public Property City As String
        Public Property State_Id As String
        Public Property Zip As String
        Public Property County_Id As String
    End Class

End Namespace
