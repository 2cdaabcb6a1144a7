Imports System.Collections.ObjectModel
Imports System.Windows.Input
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' Attendance and issuance of one day: the appointments of the date, who arrived, what each was
    ''' issued, and the service fee adjustments; a WIC ID search marks the participant's appointment.
    ''' </summary>
    Public Class AttendanceAndIssuanceViewModel
        Inherits ViewModelBase

#Region "Fields"
        ''' <summary>
        ''' Used for three calls: the ServiceContent reference list once at construction, the day's
        ''' Appointment search in LoadDay, and one Save per appointment in SaveChanges.
        ''' </summary>
        Private ReadOnly m_Facade As DataFacadeProxy
        ''' <summary>
        ''' Holds only the calendar day: the setter drops the time part, and LoadDay formats this
        ''' value as yyyy-MM-dd to build the StartTime search.
        ''' </summary>
        Private m_CurrentDate As Date = Date.Today
        ''' <summary>
        ''' Built once, and the same list instance is handed to every AttendanceAppointment as
        ''' APPOINTMENT_ISSUES, so the choices are not read again on each day change.
        ''' </summary>
        Private ReadOnly m_Issues As List(Of ServiceContentItem)
#End Region

        Public Sub New()
            Me.New(DataServicesFactory.GetDataFacade())
        End Sub

        Public Sub New(facade As DataFacadeProxy)
            m_Facade = facade
            ' Each reference entry's Code becomes SERVICE_CONTENT_NBR and its Description becomes
            ' SERVICE_CONTENT_DESCRIPTION. This must run before LoadDay below, because LoadDay
            ' passes m_Issues into each appointment.
            m_Issues = facade.GetReferenceList("ServiceContent").Select(Function(i) New ServiceContentItem With {.SERVICE_CONTENT_NBR = i.Code, .SERVICE_CONTENT_DESCRIPTION = i.Description}).ToList()
            searchAppointmentsCommand = New RelayCommand(AddressOf SearchAppointments)
            getDayAppointmentsForClinicRoleCommand = New RelayCommand(Sub(o) LoadDay())
            saveAttendacneAndIssuanceChangesCommand = New RelayCommand(Sub(o) SaveChanges())
            ' The bound row arrives as the command parameter; the add command passes +1 and the
            ' remove command passes -1, and AdjustFee keeps the result within 0 to 9.
            addAppointmentsCommandR = New RelayCommand(Sub(o) AdjustFee(o, 1))
            removeAppointmentsCommandR = New RelayCommand(Sub(o) AdjustFee(o, -1))
            ' Fills APPOINTMENTS for today, the starting value of m_CurrentDate, so the screen
            ' opens with a day already shown.
            LoadDay()
        End Sub

#Region "Properties"
        ''' <summary>The appointments of the day shown.</summary>
        Public ReadOnly Property APPOINTMENTS As New ObservableCollection(Of AttendanceAppointment)

        ''' <summary>The appointment the last WIC ID search found.</summary>
        Public ReadOnly Property SelectedClinicSlot As New ClinicSlotSelection

        ''' <summary>The WIC ID typed in the search box.</summary>
        Public Property SearchWicId As String

        ''' <summary>The day whose appointments are shown; choosing another shows its appointments.</summary>
        Public Property currentDate As Date
            Get
                Return m_CurrentDate
            End Get
            Set(value As Date)
                m_CurrentDate = value.Date
                LoadDay()
            End Set
        End Property

        Public ReadOnly Property searchAppointmentsCommand As ICommand
        Public ReadOnly Property getDayAppointmentsForClinicRoleCommand As ICommand
        Public ReadOnly Property saveAttendacneAndIssuanceChangesCommand As ICommand
        Public ReadOnly Property addAppointmentsCommandR As ICommand
        Public ReadOnly Property removeAppointmentsCommandR As ICommand
#End Region

#Region "Methods"
        ''' <summary>Shows the stored appointments of the day.</summary>
        Public Sub LoadDay()
            ' Every load builds new AttendanceAppointment objects from the stored records, so a
            ' value changed on screen but not yet passed to SaveChanges is replaced by the stored
            ' one.
            APPOINTMENTS.Clear()
            ' The criterion value is the day text followed by "*". Results are ordered by the
            ' StartTime text as stored, not by a parsed time.
            For Each stored As DataRecord In m_Facade.Search("Appointment", Criteria("StartTime", m_CurrentDate.ToString("yyyy-MM-dd") & "*")).OrderBy(Function(r) r("StartTime"))
                APPOINTMENTS.Add(New AttendanceAppointment(stored, m_Issues))
            Next
            ' The appointment marked by an earlier WIC ID search belongs to the old list, so the
            ' mark is cleared on every load.
            SelectedClinicSlot.ACTION_TARGET_CLINIC_SLOT.SELECTED_APPOINTMENT = Nothing
            ' Raised here rather than only in the setter, so the binding also shows the day after
            ' the refresh command or the constructor loads it.
            RaisePropertyChanged("currentDate")
        End Sub

        ''' <summary>Marks the day's appointment of the WIC ID typed; a WIC ID is required.</summary>
        Private Sub SearchAppointments(parameter As Object)
            ClearValidationErrors("SearchWicId")
            ' A box that is empty or holds only spaces raises a validation error on SearchWicId,
            ' and the appointment list is not searched.
            If String.IsNullOrWhiteSpace(SearchWicId) Then
                AddValidationError("SearchWicId", New ArgumentException("Enter the WIC ID to search for."))
                Return
            End If
            ' The typed value is trimmed and compared ordinally without regard to case, and only
            ' the first matching appointment of the day is taken.
            Dim found As AttendanceAppointment = APPOINTMENTS.FirstOrDefault(Function(a) String.Equals(a.WIC_ID, SearchWicId.Trim(), StringComparison.OrdinalIgnoreCase))
            ' Assigned even when nothing matched, so a failed search clears the previous mark as
            ' well as showing the warning.
            SelectedClinicSlot.ACTION_TARGET_CLINIC_SLOT.SELECTED_APPOINTMENT = found
            If found Is Nothing Then ShowStatus(String.Format("WIC ID {0} has no appointment on {1:d}.", SearchWicId, m_CurrentDate), StatusMessageTypeEnum.Warning)
        End Sub

        ''' <summary>Adds or takes one service fee adjustment of the appointment (0 to 9).</summary>
        Private Sub AdjustFee(row As Object, change As Integer)
            Dim appointment As AttendanceAppointment = TryCast(row, AttendanceAppointment)
            ' A parameter that is not an AttendanceAppointment, including Nothing, leaves every
            ' count unchanged.
            If appointment Is Nothing Then Return
            ' Clamped to 0 through 9. For example, 9 + 1 gives Min(9, 10) = 9, and 0 - 1 gives
            ' Max(0, -1) = 0.
            appointment.SERVICE_FEE_ADJUSTMENTS = Math.Max(0, Math.Min(9, appointment.SERVICE_FEE_ADJUSTMENTS + change))
        End Sub

        ''' <summary>Stores the attendance, issuance and fee adjustments of the day's appointments.</summary>
        Public Sub SaveChanges()
            For Each appointment As AttendanceAppointment In APPOINTMENTS
                ' Every appointment of the day is saved, changed or not; ToRecord first writes the
                ' screen values into the record being saved.
                m_Facade.Save("Appointment", appointment.ToRecord())
            Next
            ShowStatus(String.Format("Attendance and issuance of {0:d} saved.", m_CurrentDate))
        End Sub
#End Region

    End Class

    ''' <summary>The clinic slot whose appointment the screen marks.</summary>
    Public Class ClinicSlotSelection
        ''' <summary>
        ''' Bindings reach the mark through
        ''' SelectedClinicSlot.ACTION_TARGET_CLINIC_SLOT.SELECTED_APPOINTMENT. Only the innermost
        ''' property raises change notifications.
        ''' </summary>
        Public ReadOnly Property ACTION_TARGET_CLINIC_SLOT As New ClinicSlotTarget
    End Class

    ''' <summary>The appointment marked in a clinic slot.</summary>
    Public Class ClinicSlotTarget
        Inherits NotifyPropertyChangedBase

        Private m_SelectedAppointment As AttendanceAppointment

        Public Property SELECTED_APPOINTMENT As AttendanceAppointment
            Get
                Return m_SelectedAppointment
            End Get
            Set(value As AttendanceAppointment)
                m_SelectedAppointment = value
                ' Raised on every assignment, including an assignment of the same value or of
                ' Nothing.
                RaisePropertyChanged("SELECTED_APPOINTMENT")
            End Set
        End Property
    End Class

    ''' <summary>A service content (what is issued at an appointment).</summary>
    Public Class ServiceContentItem
        Public Property SERVICE_CONTENT_NBR As String
        Public Property SERVICE_CONTENT_DESCRIPTION As String
    End Class

    ''' <summary>One appointment of the day as the attendance grid shows it.</summary>
    Public Class AttendanceAppointment
        Inherits NotifyPropertyChangedBase

        Private ReadOnly m_Record As DataRecord
        Private m_FeeAdjustments As Integer

        Public Sub New(record As DataRecord, issues As List(Of ServiceContentItem))
            m_Record = record
            APPOINTMENT_ISSUES = issues
            ' Only the stored issue number is set here; the description stays empty. ToRecord
            ' writes this number back as IssueCode.
            APPOINTMENT_ISSUE_SERVICE_CONTENT = New ServiceContentItem With {.SERVICE_CONTENT_NBR = record("IssueCode")}
            ' A missing or non-numeric FeeAdjustments value leaves m_FeeAdjustments at 0.
            Integer.TryParse(record("FeeAdjustments"), m_FeeAdjustments)
            ' Only the exact text "True" counts as true. Boolean.ToString in ToRecord writes
            ' "True" or "False", so a saved value reads back the same way.
            MARKED_ARRIVED = record("MarkedArrived") = "True"
            CONTAINS_FOOD = record("ContainsFood") = "True"
        End Sub

        Public ReadOnly Property WIC_ID As String
            Get
                Return m_Record("WicId")
            End Get
        End Property
        Public ReadOnly Property FIRST_NAME As String
            Get
                Return m_Record("FirstName")
            End Get
        End Property
        Public ReadOnly Property LAST_NAME As String
            Get
                Return m_Record("LastName")
            End Get
        End Property
        Public ReadOnly Property MIDDLE_NAME As String
            Get
                Return m_Record("MiddleName")
            End Get
        End Property
        Public ReadOnly Property APPOINTMENT_TIME As Date?
            Get
                Dim time As Date
                ' A StartTime that does not parse as a date gives Nothing rather than an
                ' exception.
                If Date.TryParse(m_Record("StartTime"), time) Then Return time
                Return Nothing
            End Get
        End Property
        Public ReadOnly Property DISPLAYED_IN_FUSION As Boolean
            Get
                Return m_Record("Displayed") = "True"
            End Get
        End Property

        ''' <summary>
        ''' These two auto-properties raise no change notification; ToRecord reads their current
        ''' values when the day is saved.
        ''' </summary>
        Public Property MARKED_ARRIVED As Boolean
        Public Property CONTAINS_FOOD As Boolean
        Public ReadOnly Property APPOINTMENT_ISSUES As List(Of ServiceContentItem)
        Public ReadOnly Property APPOINTMENT_ISSUE_SERVICE_CONTENT As ServiceContentItem

        Public Property SERVICE_FEE_ADJUSTMENTS As Integer
            Get
                Return m_FeeAdjustments
            End Get
            Set(value As Integer)
                ' The setter itself does not clamp the value; the 0 to 9 range is kept only by
                ' AdjustFee.
                m_FeeAdjustments = value
                RaisePropertyChanged("SERVICE_FEE_ADJUSTMENTS")
            End Set
        End Property

        ''' <summary>The stored appointment with the values changed here.</summary>
        Public Function ToRecord() As DataRecord
            ' The values are written into the same DataRecord held since construction, and that
            ' same instance is returned, so the record itself changes.
            m_Record("MarkedArrived") = MARKED_ARRIVED.ToString()
            m_Record("ContainsFood") = CONTAINS_FOOD.ToString()
            m_Record("IssueCode") = APPOINTMENT_ISSUE_SERVICE_CONTENT.SERVICE_CONTENT_NBR
            m_Record("FeeAdjustments") = m_FeeAdjustments.ToString()
            Return m_Record
        End Function
    End Class

End Namespace
