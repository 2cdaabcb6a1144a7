Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>An entry of a pick list of the outreach organization screen.</summary>
    Public Class OutreachListItem

#Region "Properties"
        Public Property ListName As String
        Public Property Code As String
        Public Property ItemValue As String
        Public Property IsSelected As Boolean
#End Region

    End Class

    ''' <summary>
    ''' An outreach organization: its type, caring-hands flag, name and code, and the local agencies
    ''' and clinics it works with (chosen in the lists).
    ''' </summary>
    Public Class AddEditViewOutreachOrganizationVM
        Inherits ViewModelBase

#Region "Fields"
        Private m_IsTaxInformationVisible As Boolean
        Private m_IsSiteInformationVisible As Boolean
#End Region

        Public Sub New()
            Me.New(DataServicesFactory.GetDataFacade())
        End Sub

        Public Sub New(facade As DataFacadeProxy)
            OutreachTypeList = ListOf(facade, "OutreachType")
            LocalAgencyList = ListOf(facade, "Agency")
            ClinicList = ListOf(facade, "Clinic")
            SelectionChangedCommand = New RelayCommand(AddressOf UpdateSelection)
            DeselectCommand = New RelayCommand(AddressOf UpdateSelection)
            TextChangedCommand = New RelayCommand(Sub(p) PageIsDirty = True)
            ToggleTaxInformationCommand = New RelayCommand(Sub(p) IsTaxInformationVisible = Not IsTaxInformationVisible)
            ToggleSiteInformationCommand = New RelayCommand(Sub(p) IsSiteInformationVisible = Not IsSiteInformationVisible)
        End Sub

#Region "Properties"
        Public ReadOnly Property OutreachTypeList As List(Of OutreachListItem)
        Public ReadOnly Property LocalAgencyList As List(Of OutreachListItem)
        Public ReadOnly Property ClinicList As List(Of OutreachListItem)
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

        Public Property IsTaxInformationVisible As Boolean
            Get
                Return m_IsTaxInformationVisible
            End Get
            Set(value As Boolean)
                m_IsTaxInformationVisible = value
                RaisePropertyChanged("IsTaxInformationVisible")
            End Set
        End Property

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

        Private Shared Function ListOf(facade As DataFacadeProxy, listName As String) As List(Of OutreachListItem)
            Return facade.GetReferenceList(listName).Select(Function(i) New OutreachListItem With {.ListName = listName, .Code = i.Code, .ItemValue = i.Description}).ToList()
        End Function
#End Region

    End Class

End Namespace
