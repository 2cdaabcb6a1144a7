Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>An entry of a pick list of the outreach organization screen.</summary>
    Public Class OutreachListItem

#Region "Properties"
        Public Property Code As String
        Public Property ItemValue As String
        Public Property IsSelected As Boolean
#End Region

    End Class

    ''' <summary>
    ''' A contact or site row of the outreach organization grids: each address field an entry whose
    ''' ItemValue the grid edits; a state not of the list is typed in a text box instead.
    ''' </summary>
    Public Class OutreachAddressRow

#Region "Properties"
        ''' <summary>Id of the row's saved record, Nothing until it is saved.</summary>
        Public Property Id As String
        Public Property FirstName As New OutreachListItem
        Public Property MiddleInitial As New OutreachListItem
        Public Property LastName As New OutreachListItem
        Public Property AddressLine1 As New OutreachListItem
        Public Property City As New OutreachListItem
        Public Property State As New OutreachListItem
        Public Property PostalCode As New OutreachListItem
        Public Property POBox As New OutreachListItem
        Public Property Country As New OutreachListItem
        Public Property SiteName As String
        Public Property Phone1 As String
        Public Property Phone2 As String
        Public Property Phone3 As String
        Public Property Email As String
        Public Property IsEnabled As Boolean = True
        ''' <summary>The states to choose from; the organization screen gives them to each row.</summary>
        Public Property StateList As List(Of OutreachListItem)

        Public ReadOnly Property IsUnrecognizedState As Boolean
            Get
                Return Not String.IsNullOrEmpty(State.ItemValue) AndAlso StateList IsNot Nothing AndAlso Not StateList.Any(Function(s) s.ItemValue = State.ItemValue)
            End Get
        End Property
#End Region

#Region "Methods"
        ''' <summary>The row as a record of the organization, Nothing when nothing is entered in it.</summary>
        Public Function ToRecord(organizationId As String) As DataRecord
            Dim record As New DataRecord With {.Id = Id}
            For Each field In New Dictionary(Of String, String) From {
                    {"FirstName", FirstName.ItemValue}, {"MiddleInitial", MiddleInitial.ItemValue}, {"LastName", LastName.ItemValue}, {"SiteName", SiteName},
                    {"AddressLine1", AddressLine1.ItemValue}, {"City", City.ItemValue}, {"State", State.ItemValue}, {"PostalCode", PostalCode.ItemValue},
                    {"POBox", POBox.ItemValue}, {"Country", Country.ItemValue}, {"Phone1", Phone1}, {"Phone2", Phone2}, {"Phone3", Phone3}, {"Email", Email}}
                If Not String.IsNullOrWhiteSpace(field.Value) Then record(field.Key) = field.Value.Trim()
            Next
            If record.Fields.Count = 0 Then Return Nothing
            record("OrganizationId") = organizationId
            Return record
        End Function
#End Region

    End Class

    ''' <summary>
    ''' An outreach organization: its type, caring-hands flag, name and code, and the local agencies
    ''' and clinics it works with (chosen in the lists).
    ''' </summary>
    Public Class AddEditViewOutreachOrganizationVM
        Inherits ViewModelBase

#Region "Fields"
        Private ReadOnly m_Facade As DataFacadeProxy
        Private m_Organization As New DataRecord()
        Private m_IsTaxInformationVisible As Boolean = True
        Private m_IsSiteInformationVisible As Boolean = True
#End Region

        Public Sub New()
            Me.New(DataServicesFactory.GetDataFacade())
        End Sub

        Public Sub New(facade As DataFacadeProxy)
            m_Facade = facade
            StateList = ListOf(facade, "State")
            OutreachTypeList = ListOf(facade, "OutreachType")
            LocalAgencyList = ListOf(facade, "Agency")
            ClinicList = ListOf(facade, "Clinic")
            SelectionChangedCommand = New RelayCommand(AddressOf UpdateSelection)
            DeselectCommand = New RelayCommand(AddressOf UpdateSelection)
            TextChangedCommand = New RelayCommand(Sub(p) PageIsDirty = True)
            ToggleTaxInformationCommand = New RelayCommand(Sub(p) IsTaxInformationVisible = Not IsTaxInformationVisible)
            ToggleSiteInformationCommand = New RelayCommand(Sub(p) IsSiteInformationVisible = Not IsSiteInformationVisible)
            SaveCommand = New RelayCommand(AddressOf Save)
            For Each rows As ObservableCollection(Of OutreachAddressRow) In {Contacts, Sites}
                AddHandler rows.CollectionChanged, AddressOf GiveStates
                rows.Add(New OutreachAddressRow())
            Next
        End Sub

#Region "Properties"
        Public ReadOnly Property OutreachTypeList As List(Of OutreachListItem)
        Public ReadOnly Property LocalAgencyList As List(Of OutreachListItem)
        Public ReadOnly Property ClinicList As List(Of OutreachListItem)
        Public ReadOnly Property StateList As List(Of OutreachListItem)
        ''' <summary>Rows of the contacts grid (one blank row to start; the grid adds more).</summary>
        Public ReadOnly Property Contacts As New ObservableCollection(Of OutreachAddressRow)
        ''' <summary>Rows of the sites grid.</summary>
        Public ReadOnly Property Sites As New ObservableCollection(Of OutreachAddressRow)
        Public Property OutreachType As Object
        Public Property IsNSA As Boolean
        Public Property OrganizationName As String
        Public Property OrganizationCode As String
        Public Property IsOrganizationDetailsTabEnabled As Boolean = True

        Public ReadOnly Property SelectionChangedCommand As RelayCommand
        Public ReadOnly Property DeselectCommand As RelayCommand
        Public ReadOnly Property TextChangedCommand As RelayCommand
        Public ReadOnly Property ToggleTaxInformationCommand As RelayCommand
        Public ReadOnly Property ToggleSiteInformationCommand As RelayCommand
        Public ReadOnly Property SaveCommand As RelayCommand

        ''' <summary>True while the contacts grid below the Tax Information link shows; the link flips it.</summary>
        Public Property IsTaxInformationVisible As Boolean
            Get
                Return m_IsTaxInformationVisible
            End Get
            Set(value As Boolean)
                m_IsTaxInformationVisible = value
                RaisePropertyChanged("IsTaxInformationVisible")
            End Set
        End Property

        ''' <summary>True while the sites grid shows; the Site Information link flips it.</summary>
        Public Property IsSiteInformationVisible As Boolean
            Get
                Return m_IsSiteInformationVisible
            End Get
            Set(value As Boolean)
                m_IsSiteInformationVisible = value
                RaisePropertyChanged("IsSiteInformationVisible")
            End Set
        End Property
#End Region

#Region "Methods"
        ''' <summary>
        ''' Takes the selected items of one list (agencies or clinics) as that list's choice; an empty
        ''' selection names no list and changes nothing.
        ''' </summary>
        Public Sub UpdateSelection(parameter As Object)
            Dim chosen As List(Of OutreachListItem) = If(TryCast(parameter, IEnumerable), New Object() {}).OfType(Of OutreachListItem)().ToList()
            For Each list As List(Of OutreachListItem) In {LocalAgencyList, ClinicList}
                If Not list.Any(Function(item) chosen.Contains(item)) Then Continue For
                For Each item As OutreachListItem In list
                    item.IsSelected = chosen.Contains(item)
                Next
                PageIsDirty = True
            Next
        End Sub

        ''' <summary>
        ''' Saves the organization (type, caring-hands flag, name, code, chosen agencies and clinics) and
        ''' its contacts and sites that hold any entry; it needs a type and a name.
        ''' </summary>
        Public Sub Save(parameter As Object)
            ClearValidationErrors("OrganizationName")
            If OutreachType Is Nothing OrElse String.IsNullOrWhiteSpace(OrganizationName) Then
                AddValidationError("OrganizationName", New ArgumentException("Choose the organization type and enter its name."))
                Return
            End If
            m_Organization("OutreachType") = OutreachType.ToString()
            m_Organization("IsNSA") = IsNSA.ToString()
            m_Organization("Name") = OrganizationName.Trim()
            m_Organization("Code") = OrganizationCode
            m_Organization("Agencies") = String.Join(";", LocalAgencyList.Where(Function(i) i.IsSelected).Select(Function(i) i.Code))
            m_Organization("Clinics") = String.Join(";", ClinicList.Where(Function(i) i.IsSelected).Select(Function(i) i.Code))
            m_Organization = m_Facade.Save("OutreachOrganization", m_Organization)
            For Each entity In New Dictionary(Of String, ObservableCollection(Of OutreachAddressRow)) From {{"OutreachOrganizationContact", Contacts}, {"OutreachOrganizationSite", Sites}}
                For Each row As OutreachAddressRow In entity.Value
                    Dim record As DataRecord = row.ToRecord(m_Organization.Id)
                    If record IsNot Nothing Then row.Id = m_Facade.Save(entity.Key, record).Id
                Next
            Next
            PageIsDirty = False
            ShowStatus("The outreach organization is saved.")
        End Sub

        Private Sub GiveStates(sender As Object, e As NotifyCollectionChangedEventArgs)
            If e.NewItems Is Nothing Then Return
            For Each row As OutreachAddressRow In e.NewItems
                row.StateList = StateList
            Next
        End Sub

        Private Shared Function ListOf(facade As DataFacadeProxy, listName As String) As List(Of OutreachListItem)
            Return facade.GetReferenceList(listName).Select(Function(i) New OutreachListItem With {.Code = i.Code, .ItemValue = i.Description}).ToList()
        End Function
#End Region

    End Class

End Namespace
