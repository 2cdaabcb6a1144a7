Imports System.Collections.ObjectModel
Imports System.Windows.Input
Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' Staff training of a clinic: the clinic is found by its ID or by name, and each staff role
    ''' of the clinic's age group is rated adequate, infrequently covering for staff, or inadequate.
    ''' </summary>
    Public Class ManageStaffTrainingViewModel
        Inherits ViewModelBase

#Region "Fields"
        Private ReadOnly m_Facade As DataFacadeProxy
        Private m_IdSearchChecked As Boolean = True
#End Region

        Public Sub New()
            Me.New(DataServicesFactory.GetDataFacade())
        End Sub

        Public Sub New(facade As DataFacadeProxy)
            m_Facade = facade
            _currentClinic = New StaffTrainingClinic(AddressOf LoadRoles)
            SearchClinicsById = New RelayCommand(AddressOf SearchById)
            SearchClinicsByNameORAgency = New RelayCommand(Sub(o) SearchByName())
            ClinicNameAgencySelectionChangedCommand = New RelayCommand(AddressOf ChooseClinic)
        End Sub

#Region "Properties"
        ''' <summary>The clinic whose staff training is shown (ClinicID, Age_group).</summary>
        Public ReadOnly Property _currentClinic As StaffTrainingClinic

        Public Property IdSearchChecked As Boolean
            Get
                Return m_IdSearchChecked
            End Get
            Set(value As Boolean)
                m_IdSearchChecked = value
                RaisePropertyChanged("IdSearchChecked", "NameSearchChecked")
            End Set
        End Property

        Public Property NameSearchChecked As Boolean
            Get
                Return Not m_IdSearchChecked
            End Get
            Set(value As Boolean)
                IdSearchChecked = Not value
            End Set
        End Property

        ''' <summary>The text of the clinic name search.</summary>
        Public Property ClinicAgencySearchText As String

        ''' <summary>The clinics the name search found.</summary>
        Public ReadOnly Property ClinicsSearchView As New ObservableCollection(Of StaffTrainingClinicItem)

        ''' <summary>The staff roles of the clinic with their training ratings.</summary>
        Public ReadOnly Property RolesList As New ObservableCollection(Of StaffTrainingRole)

        Public ReadOnly Property SearchClinicsById As ICommand
        Public ReadOnly Property SearchClinicsByNameORAgency As ICommand
        Public ReadOnly Property ClinicNameAgencySelectionChangedCommand As ICommand
#End Region

#Region "Methods"
        ''' <summary>Shows the clinic of the ID typed; an ID no clinic has is an error.</summary>
        Private Sub SearchById(parameter As Object)
            ClearValidationErrors("ClinicID")
            Dim id As String = If(If(parameter, _currentClinic.ClinicID), "").ToString().Trim()
            If Not m_Facade.GetReferenceList("Clinic").Any(Function(c) c.Code = id) Then
                AddValidationError("ClinicID", New ArgumentException(String.Format("No clinic has the ID '{0}'.", id)))
                RolesList.Clear()
                Return
            End If
            _currentClinic.ClinicID = id
            LoadRoles()
        End Sub

        ''' <summary>Finds the clinics whose name holds the text typed.</summary>
        Private Sub SearchByName()
            ClinicsSearchView.Clear()
            Dim text As String = If(ClinicAgencySearchText, "").Trim()
            For Each clinic As ReferenceItem In m_Facade.GetReferenceList("Clinic").Where(Function(c) c.Description.IndexOf(text, StringComparison.OrdinalIgnoreCase) >= 0)
                ClinicsSearchView.Add(New StaffTrainingClinicItem With {.CLINIC_ID = clinic.Code, .CLINIC_NAME = clinic.Description})
            Next
        End Sub

        ''' <summary>Shows the clinic chosen among those found by name.</summary>
        Private Sub ChooseClinic(chosen As Object)
            Dim item As StaffTrainingClinicItem = TryCast(chosen, StaffTrainingClinicItem)
            If item Is Nothing Then Return
            _currentClinic.ClinicID = item.CLINIC_ID
            LoadRoles()
        End Sub

        ''' <summary>Shows the roles with the ratings stored for the clinic and its age group.</summary>
        Public Sub LoadRoles()
            RolesList.Clear()
            If String.IsNullOrEmpty(_currentClinic.ClinicID) Then Return
            Dim ageGroup As String = If(_currentClinic.Age_group, "Youth", "Adult")
            For Each role As ReferenceItem In m_Facade.GetReferenceList("StaffRole")
                Dim stored As DataRecord = m_Facade.Search("StaffTraining", Criteria("ClinicId", _currentClinic.ClinicID, "AgeGroup", ageGroup, "LaborCategory", role.Code)).FirstOrDefault()
                If stored Is Nothing Then stored = New DataRecord With {.Fields = Criteria("ClinicId", _currentClinic.ClinicID, "AgeGroup", ageGroup, "LaborCategory", role.Code)}
                RolesList.Add(New StaffTrainingRole(stored, role.Description, AddressOf SaveRating))
            Next
        End Sub

        ''' <summary>Stores the rating chosen for a role.</summary>
        Private Sub SaveRating(role As StaffTrainingRole)
            role.Record.Id = m_Facade.Save("StaffTraining", role.Record).Id
        End Sub
#End Region

    End Class

    ''' <summary>The clinic chosen on the staff training screen; a change of age group shows its roles.</summary>
    Public Class StaffTrainingClinic
        Inherits NotifyPropertyChangedBase

        Private ReadOnly m_AgeGroupChanged As Action
        Private m_ClinicID As String
        Private m_AgeGroup As Boolean

        Public Sub New(ageGroupChanged As Action)
            m_AgeGroupChanged = ageGroupChanged
        End Sub

        Public Property ClinicID As String
            Get
                Return m_ClinicID
            End Get
            Set(value As String)
                m_ClinicID = value
                RaisePropertyChanged("ClinicID")
            End Set
        End Property

        ''' <summary>True for the youth age group, False for adults.</summary>
        Public Property Age_group As Boolean
            Get
                Return m_AgeGroup
            End Get
            Set(value As Boolean)
                If m_AgeGroup = value Then Return
                m_AgeGroup = value
                RaisePropertyChanged("Age_group")
                m_AgeGroupChanged()
            End Set
        End Property
    End Class

    ''' <summary>A clinic found by the name search.</summary>
    Public Class StaffTrainingClinicItem
        Public Property CLINIC_ID As String
        Public Property CLINIC_NAME As String
        Public Property CLINIC_AGENCY_NAME As String
    End Class

    ''' <summary>A staff role of the clinic and its training rating (one of three).</summary>
    Public Class StaffTrainingRole
        Inherits NotifyPropertyChangedBase

        Private ReadOnly m_Saved As Action(Of StaffTrainingRole)

        Public Sub New(record As DataRecord, displayName As String, saved As Action(Of StaffTrainingRole))
            Me.Record = record
            Me.DisplayName = displayName
            m_Saved = saved
        End Sub

        Public ReadOnly Property Record As DataRecord
        Public ReadOnly Property DisplayName As String
        Public ReadOnly Property ToolTipImageSource As String

        Public ReadOnly Property LABOR_CATEGORY_ID As String
            Get
                Return Record("LaborCategory")
            End Get
        End Property

        Public Property IS_ADEQUATE As Boolean
            Get
                Return Record("Rating") = "ADEQUATE"
            End Get
            Set(value As Boolean)
                Rate("ADEQUATE", value)
            End Set
        End Property

        Public Property IS_INFREQ_COVERSTAFF As Boolean
            Get
                Return Record("Rating") = "IN_OPTIMALLY_TRAINED"
            End Get
            Set(value As Boolean)
                Rate("IN_OPTIMALLY_TRAINED", value)
            End Set
        End Property

        Public Property IS_INADEQUATE As Boolean
            Get
                Return Record("Rating") = "IN_ADEQUATE"
            End Get
            Set(value As Boolean)
                Rate("IN_ADEQUATE", value)
            End Set
        End Property

        Private Sub Rate(rating As String, chosen As Boolean)
            If Not chosen OrElse Record("Rating") = rating Then Return
            Record("Rating") = rating
            m_Saved(Me)
            RaisePropertyChanged("IS_ADEQUATE", "IS_INFREQ_COVERSTAFF", "IS_INADEQUATE")
        End Sub
    End Class

End Namespace
