Imports System.Collections.ObjectModel
Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' The appointment slot template of one week day: who works the slots (a staff member or a staff
    ''' role), lunch break and the hours of each clinic. GP_DATA holds the choices, OP_DATA the day.
    ''' </summary>
    Public Class AppointmentSlotTemplateViewModel
        Inherits ViewModelBase

#Region "Fields"
        Private ReadOnly m_Facade As DataFacadeProxy
#End Region

        Public Sub New()
            Me.New(DataServicesFactory.GetDataFacade(), Date.Today.DayOfWeek.ToString())
        End Sub

        Public Sub New(facade As DataFacadeProxy, weekDay As String)
            m_Facade = facade
            rolesCollectionChanged = New RelayCommand(AddressOf OnRolesCollectionChanged)
            Load(weekDay)
        End Sub

#Region "Properties"
        ''' <summary>The choices: staff, roles, times, intervals and the template shown.</summary>
        Public ReadOnly Property GP_DATA As New SlotTemplateChoices

        ''' <summary>The week day being set up.</summary>
        Public ReadOnly Property OP_DATA As New SlotTemplateDay

        ''' <summary>Reloads the staff roles when the slots are given to a role rather than a staff member.</summary>
        Public ReadOnly Property rolesCollectionChanged As RelayCommand
#End Region

#Region "Methods"
        ''' <summary>Reads the choices and the stored template of the week day.</summary>
        Public Sub Load(weekDay As String)
            For Each staff As ReferenceItem In m_Facade.GetReferenceList("Staff")
                GP_DATA.WicsStaff.Add(New SlotStaff With {.DATA_LABOR_CATEGORY_NBR = staff.Code, .STAFF_NAME = staff.Description, .DisplayName = staff.Description})
            Next
            For Each interval As ReferenceItem In m_Facade.GetReferenceList("SlotInterval")
                GP_DATA.Intervals.Add(New SlotChoice With {.DataValue = interval.Code, .DisplayValue = interval.Description})
            Next
            For minutes As Integer = 7 * 60 To 19 * 60 Step 15
                Dim time As Date = Date.Today.AddMinutes(minutes)
                GP_DATA.DayStartTimes.Add(New SlotChoice With {.TimeValue = time.ToString("HH:mm"), .DisplayValue = time.ToString("h:mm tt")})
                GP_DATA.DayOfferedTimes.Add(New SlotChoice With {.TimeValue = time.ToString("HH:mm"), .DisplayValue = time.ToString("h:mm tt")})
            Next
            LoadRoles()

            OP_DATA.WEEK_DAY = weekDay
            Dim template As DataRecord = m_Facade.Search("SlotTemplate", Criteria("WeekDay", weekDay)).FirstOrDefault()
            OP_DATA.SpecificSettings = template
            If template Is Nothing Then template = New DataRecord()
            GP_DATA.SelectedTemplate.DisplayName = If(template("Name"), weekDay & " template")
            OP_DATA.Wics_staff_assignedByGenericStaffRole = template("AssignedBy") = "Role"
            OP_DATA.Wics_staff_assignedByWICStaffRole = Not OP_DATA.Wics_staff_assignedByGenericStaffRole
            OP_DATA.Labor_category_nbr = template("LaborCategory")
            OP_DATA.LUNCH_FROM = template("LunchFrom")
            OP_DATA.LUNCH_TO = template("LunchTo")
            For Each clinic As ReferenceItem In m_Facade.GetReferenceList("Clinic")
                Dim key As String = "Clinic." & clinic.Code & "."
                OP_DATA.CLINICS.Add(New SlotTemplateClinic With {.CLINIC_NAME = clinic.Description, .CLINIC_START_TIME = template(key & "Start"), .CLINIC_END_TIME = template(key & "End"), .CLINIC_INTERVAL = template(key & "Interval")})
            Next
        End Sub

        ''' <summary>Reads the staff roles and counts the slot templates given to each.</summary>
        Private Sub LoadRoles()
            Dim templates As List(Of DataRecord) = m_Facade.Search("SlotTemplate", New Dictionary(Of String, String))
            GP_DATA.addMenuRoles.Clear()
            OP_DATA.Rank_list.Clear()
            For Each role As ReferenceItem In m_Facade.GetReferenceList("StaffRole")
                GP_DATA.addMenuRoles.Add(New SlotStaff With {.DATA_LABOR_CATEGORY_NBR = role.Code, .STAFF_NAME = role.Description, .DisplayName = role.Description})
                Dim count As Integer = templates.Where(Function(t) t("AssignedBy") = "Role" AndAlso t("LaborCategory") = role.Code).Count()
                OP_DATA.Rank_list.Add(New SlotRank With {.CATEGORY_DESCRIPTION = role.Description, .COUNT = count})
            Next
        End Sub

        ''' <summary>
        ''' The slots go to a staff role now: reload the roles, and drop a chosen staff member that is no role.
        ''' </summary>
        Private Sub OnRolesCollectionChanged(parameter As Object)
            LoadRoles()
            If Not GP_DATA.addMenuRoles.Any(Function(r) r.DATA_LABOR_CATEGORY_NBR = OP_DATA.Labor_category_nbr) Then OP_DATA.Labor_category_nbr = Nothing
        End Sub
#End Region

    End Class

    ''' <summary>The choices of the slot template screen.</summary>
    Public Class SlotTemplateChoices
        Public ReadOnly Property WicsStaff As New ObservableCollection(Of SlotStaff)
        Public ReadOnly Property addMenuRoles As New ObservableCollection(Of SlotStaff)
        Public ReadOnly Property DayStartTimes As New ObservableCollection(Of SlotChoice)
        Public ReadOnly Property DayOfferedTimes As New ObservableCollection(Of SlotChoice)
        Public ReadOnly Property Intervals As New ObservableCollection(Of SlotChoice)
        Public ReadOnly Property SelectedTemplate As New SlotStaff
    End Class

    ''' <summary>The week day of the slot template being set up.</summary>
    Public Class SlotTemplateDay
        Inherits NotifyPropertyChangedBase

        Private m_Labor_category_nbr As String
        Private m_Wics_staff_assignedByWICStaffRole As Boolean
        Private m_Wics_staff_assignedByGenericStaffRole As Boolean

        Public Property WEEK_DAY As String

        ''' <summary>True when the slots go to a staff member (the view shows the staff list).</summary>
        Public Property Wics_staff_assignedByWICStaffRole As Boolean
            Get
                Return m_Wics_staff_assignedByWICStaffRole
            End Get
            Set(value As Boolean)
                m_Wics_staff_assignedByWICStaffRole = value
                RaisePropertyChanged("Wics_staff_assignedByWICStaffRole")
            End Set
        End Property

        ''' <summary>True when the slots go to a staff role (the view shows the role list).</summary>
        Public Property Wics_staff_assignedByGenericStaffRole As Boolean
            Get
                Return m_Wics_staff_assignedByGenericStaffRole
            End Get
            Set(value As Boolean)
                m_Wics_staff_assignedByGenericStaffRole = value
                RaisePropertyChanged("Wics_staff_assignedByGenericStaffRole")
            End Set
        End Property

        Public Property LUNCH_FROM As String
        Public Property LUNCH_TO As String
        ''' <summary>The day's stored settings; Nothing while the day has none of its own.</summary>
        Public Property SpecificSettings As Object
        Public ReadOnly Property Rank_list As New ObservableCollection(Of SlotRank)
        Public ReadOnly Property CLINICS As New ObservableCollection(Of SlotTemplateClinic)

        ''' <summary>The staff member or role the slots go to.</summary>
        Public Property Labor_category_nbr As String
            Get
                Return m_Labor_category_nbr
            End Get
            Set(value As String)
                m_Labor_category_nbr = value
                RaisePropertyChanged("Labor_category_nbr")
            End Set
        End Property
    End Class

    ''' <summary>A staff member or staff role to give slots to.</summary>
    Public Class SlotStaff
        Public Property DATA_LABOR_CATEGORY_NBR As String
        Public Property STAFF_NAME As String
        Public Property DisplayName As String
    End Class

    ''' <summary>A time or interval to choose.</summary>
    Public Class SlotChoice
        Public Property DisplayValue As String
        Public Property TimeValue As String
        Public Property DataValue As String
    End Class

    ''' <summary>How many slot templates a staff role has.</summary>
    Public Class SlotRank
        Public Property CATEGORY_DESCRIPTION As String
        Public Property COUNT As Integer
    End Class

    ''' <summary>A clinic's hours on the week day.</summary>
    Public Class SlotTemplateClinic
        Public Property CLINIC_NAME As String
        Public Property CLINIC_START_TIME As String
        Public Property CLINIC_END_TIME As String
        Public Property CLINIC_INTERVAL As String
    End Class

End Namespace
