Imports System.Globalization
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Framework
Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' The clinic master calendar: loads the time slots and appointments of the displayed month
    ''' for every clinic through the data facade, and books the slots staff pick.
    ''' Records: TimeSlot and Appointment, with fields Clinic, AppointmentType (codes of the
    ''' reference lists), StartTime, EndTime (yyyy-MM-ddTHH:mm), SlotType (slots) and Description;
    ''' an appointment is booked for the open visit's participant (WicId its id, FirstName, LastName).
    ''' </summary>
    Public Class ClinicMasterCalendarVM
        Inherits ViewModelBase

#Region "Fields"
        Public Const SlotEntity As String = "TimeSlot"
        Public Const AppointmentEntity As String = "Appointment"
        Private Const TimeFormat As String = "yyyy-MM-ddTHH:mm"
        Protected ReadOnly m_Facade As DataFacadeProxy
        Private m_DisplayDate As Date
        Private m_SelectedDate As Date
        Private m_Summary As New SummaryDaySummary
        Private m_SubTypes As New List(Of CalendarEventSubType)
#End Region

        Public Sub New()
            Me.New(DataServicesFactory.GetDataFacade())
        End Sub

        Public Sub New(facade As DataFacadeProxy)
            m_Facade = facade
            m_DisplayDate = Global.Tormevo.ViewModel.TormevoDateAndTimeForView.TormevoDate
            m_SelectedDate = m_DisplayDate.Date
            BookSelectedCommand = New RelayCommand(Sub(p) BookSelected())
            AddHandler PageLoaded, Sub(s, e) Load()
        End Sub

#Region "Properties"
        ''' <summary>The day summaries of the month, per clinic (the calendar's SummaryDayData).</summary>
        Public ReadOnly Property Summary As SummaryDaySummary
            Get
                Return m_Summary
            End Get
        End Property

        Public ReadOnly Property SubTypes As List(Of CalendarEventSubType)
            Get
                Return m_SubTypes
            End Get
        End Property

        ''' <summary>The appointment types whose slots are shown (all while none is chosen).</summary>
        Public ReadOnly Property SubTypeFilter As New CalendarFilterCondition(Of Object)

        ''' <summary>The tentative appointments picked in the day view, booked by BookSelectedCommand.</summary>
        Public ReadOnly Property SelectedEvents As New ThreadSafeObservableCollection(Of ICalendarEvent)

        Public ReadOnly Property BookSelectedCommand As RelayCommand

        ''' <summary>A date of the month shown; moving to another month loads it.</summary>
        Public Property DisplayDate As Date
            Get
                Return m_DisplayDate
            End Get
            Set(value As Date)
                Dim otherMonth As Boolean = value.Year <> m_DisplayDate.Year OrElse value.Month <> m_DisplayDate.Month
                m_DisplayDate = value
                RaisePropertyChanged("DisplayDate")
                If otherMonth Then Load()
            End Set
        End Property

        ''' <summary>The day shown in the day view; a date of another month loads that month.</summary>
        Public Property SelectedDate As Date
            Get
                Return m_SelectedDate
            End Get
            Set(value As Date)
                m_SelectedDate = value.Date
                DisplayDate = value
                RaisePropertyChanged("SelectedDate")
                RaisePropertyChanged("SelectedDays")
            End Set
        End Property

        ''' <summary>The selected date's day of every clinic: its slots and appointments.</summary>
        Public ReadOnly Property SelectedDays As List(Of CalendarDay)
            Get
                Return m_Summary.OfType(Of CalendarDay).Where(Function(d) d.Date = m_SelectedDate).ToList()
            End Get
        End Property
#End Region

#Region "Methods"
        ''' <summary>
        ''' Reads the clinics and appointment types, then the slots and appointments of the month,
        ''' into one day per clinic and date.
        ''' </summary>
        Public Sub Load()
            Dim groups = LoadGroups()
            m_SubTypes = m_Facade.GetReferenceList("AppointmentType").Select(Function(t, i) New CalendarEventSubType With {.ID = i + 1, .Code = t.Code, .Name = t.Description}).ToList()
            Dim first As New Date(m_DisplayDate.Year, m_DisplayDate.Month, 1)
            Dim days As New Dictionary(Of String, CalendarDay)
            For Each g In groups
                For d As Integer = 0 To Date.DaysInMonth(first.Year, first.Month) - 1
                    days(DayKey(g.ID.ToString(), first.AddDays(d))) = New CalendarDay With {.Date = first.AddDays(d), .Group = g}
                Next
            Next
            LoadItems(days, first)
            Dim summary As New SummaryDaySummary
            For Each d In days.Values
                summary.Add(d)
            Next
            m_Summary = summary
            RaisePropertyChanged("Summary")
            RaisePropertyChanged("SelectedDays")
            RaisePropertyChanged("SubTypes")
        End Sub

        ''' <summary>The groups of the calendar: one a clinic.</summary>
        Protected Overridable Function LoadGroups() As List(Of CalendarGroup)
            Return m_Facade.GetReferenceList("Clinic").Select(Function(c) New CalendarGroup With {.ID = CInt(c.Code), .Name = c.Description}).ToList()
        End Function

        ''' <summary>Puts the slots and appointments of the month from first onto their days (keyed by DayKey).</summary>
        Protected Overridable Sub LoadItems(days As Dictionary(Of String, CalendarDay), first As Date)
            Dim criteria As New Dictionary(Of String, String) From {{"StartTime", first.ToString("yyyy-MM", CultureInfo.InvariantCulture) & "*"}}
            For Each r In m_Facade.Search(SlotEntity, criteria)
                Dim day As CalendarDay = Nothing
                Dim slot = New TimeSlot With {.ID = r.Id, .StartTime = ReadTime(r("StartTime")), .EndTime = ReadTime(r("EndTime")),
                                              .SlotType = GetSlotType(r("SlotType")), .EventSubType = FindSubType(r("AppointmentType"))}
                If days.TryGetValue(DayKey(r("Clinic"), slot.StartTime), day) AndAlso SubTypeFilter.Matches(slot.EventSubType) Then day.AddTimeSlot(slot)
            Next
            For Each r In m_Facade.Search(AppointmentEntity, criteria)
                Dim day As CalendarDay = Nothing
                If days.TryGetValue(DayKey(r("Clinic"), ReadTime(r("StartTime"))), day) Then
                    day.Events.Add(New CalendarEvent With {.ID = r.Id, .StartTime = ReadTime(r("StartTime")), .EndTime = ReadTime(r("EndTime")),
                                   .Description = r("Description"), .EventSubType = FindSubType(r("AppointmentType")), .Group = day.Group})
                End If
            Next
        End Sub

        ''' <summary>
        ''' Saves an appointment when it lies wholly inside an available slot of its type on its
        ''' clinic's day and overlaps no appointment there; returns whether it was booked.
        ''' </summary>
        Public Function Book(appointment As ICalendarEvent) As Boolean
            Dim day = m_Summary.OfType(Of CalendarDay).FirstOrDefault(Function(d) d.Group = appointment.Group AndAlso d.Date = appointment.StartTime.Date)
            If day Is Nothing OrElse Not day.AvailableTimeSlots.Any(Function(s) s.Holds(appointment) AndAlso Equals(s.EventSubType, appointment.EventSubType)) _
                OrElse day.Events.Any(Function(e) e.StartTime < appointment.EndTime AndAlso appointment.StartTime < e.EndTime) Then
                EventAggregatorservice.EventService.GetEvent(Of StatusMessageEvent)().Publish(New StatusMessageEventArgs With {
                    .StatusMessageType = StatusMessageTypeEnum.Warning, .Message = "The time is not free for this appointment."})
                Return False
            End If
            Dim record As New DataRecord
            record("Clinic") = appointment.Group.ID.ToString()
            record("AppointmentType") = appointment.EventSubType.Code
            record("StartTime") = appointment.StartTime.ToString(TimeFormat, CultureInfo.InvariantCulture)
            record("EndTime") = appointment.EndTime.ToString(TimeFormat, CultureInfo.InvariantCulture)
            record("Description") = appointment.Description
            Dim visit As DataRecord = m_Facade.Search("Visit", Criteria("Status", "Open")).LastOrDefault()
            Dim client As DataRecord = If(visit Is Nothing, Nothing, m_Facade.GetRecord("Participant", visit("ParticipantId")))
            If client IsNot Nothing Then
                record("WicId") = client.Id
                record("FirstName") = client("FirstName")
                record("LastName") = client("LastName")
            End If
            Dim saved = m_Facade.Save(AppointmentEntity, record)
            day.Events.Add(New CalendarEvent With {.ID = saved.Id, .StartTime = appointment.StartTime, .EndTime = appointment.EndTime,
                           .Description = appointment.Description, .EventSubType = appointment.EventSubType, .Group = day.Group})
            Return True
        End Function

        ''' <summary>Books every picked appointment; the booked ones leave SelectedEvents, and the day view redraws its days.</summary>
        Public Sub BookSelected()
            For Each appointment In SelectedEvents.ToList()
                If Book(appointment) Then SelectedEvents.Remove(appointment)
            Next
            RaisePropertyChanged("SelectedDays")
        End Sub

        Private Function FindSubType(code As String) As CalendarEventSubType
            Return m_SubTypes.FirstOrDefault(Function(t) String.Equals(t.Code, code, StringComparison.OrdinalIgnoreCase))
        End Function

        Private Shared Function ReadTime(text As String) As Date
            Return Date.ParseExact(text, TimeFormat, CultureInfo.InvariantCulture)
        End Function

        Protected Shared Function DayKey(clinic As String, time As Date) As String
            Return clinic & "|" & time.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
        End Function
#End Region

    End Class

End Namespace
