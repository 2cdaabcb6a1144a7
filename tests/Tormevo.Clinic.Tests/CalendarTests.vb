Imports System.IO
Imports Tormevo.Clinic.ViewModel
Imports Tormevo.Framework
Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy
Imports Tormevo.ServerStandIn
Imports Xunit

''' <summary>
''' A server stand-in whose data file holds the clinics and appointment types of the calendars.
''' </summary>
Public Class CalendarServerFixture
    Inherits StandInServerFixture

    Public Sub New()
        MyBase.New({"Clinic|101|North Clinic", "Clinic|201|South Clinic", "AppointmentType|CERT|Certification", "AppointmentType|NE|Nutrition Education"})
    End Sub
End Class

''' <summary>
''' One CalendarServerFixture instance serves every test in the class, so slots and appointments
''' saved by one test stay on the server for the others. The tests keep to separate months or
''' separate days, so no assertion sees another test's records.
''' </summary>
Public Class CalendarTests
    Implements IClassFixture(Of CalendarServerFixture)

    ''' <summary>
    ''' The facade of the shared fixture; every save and search in these tests goes through it.
    ''' </summary>
    Private ReadOnly m_Facade As DataFacadeProxy

    Public Sub New(fixture As CalendarServerFixture)
        m_Facade = fixture.Facade
    End Sub

    ''' <summary>
    ''' Times are written as text in the form yyyy-MM-ddTHH:mm. Clinic and type are the codes of the
    ''' fixture rows, for example "101" and "CERT", and the view model later turns them into groups
    ''' and sub-types.
    ''' </summary>
    Private Sub SaveSlot(clinic As String, type As String, slotType As String, startTime As String, endTime As String)
        Dim r As New DataRecord
        r("Clinic") = clinic : r("AppointmentType") = type : r("SlotType") = slotType : r("StartTime") = startTime : r("EndTime") = endTime
        m_Facade.Save(ClinicMasterCalendarVM.SlotEntity, r)
    End Sub

    ''' <summary>
    ''' DisplayDate is set before Load, so the load covers the month of that date and not the view
    ''' model's default.
    ''' </summary>
    Private Function LoadMonth(month As Date) As ClinicMasterCalendarVM
        Dim vm As New ClinicMasterCalendarVM(m_Facade)
        vm.DisplayDate = month
        vm.Load()
        Return vm
    End Function

    ''' <summary>
    ''' Single throws when no day, or more than one day, matches a clinic and date, so each lookup
    ''' also checks that the summary holds exactly one day per clinic per date. OfType skips any
    ''' Summary entries that are not days.
    ''' </summary>
    Private Shared Function DayOf(vm As ClinicMasterCalendarVM, clinic As Integer, day As Date) As CalendarDay
        Return vm.Summary.OfType(Of CalendarDay).Single(Function(d) d.Group.ID = clinic AndAlso d.Date = day)
    End Function

    <Fact>
    Public Sub LoadPutsSlotsAndAppointmentsOfTheMonthOnTheirClinicDay()
        SaveSlot("101", "CERT", "Available", "2031-03-04T09:00", "2031-03-04T12:00")
        ' A BlockedTime slot lands in BlockedTimes and not in AvailableTimeSlots, so each of the
        ' two lists on the north clinic's day holds exactly one slot.
        SaveSlot("101", "CERT", "BlockedTime", "2031-03-04T12:00", "2031-03-04T13:00")
        ' A Full slot marks the whole south clinic day as blocked, which the IsBlockedDay
        ' assertion further down relies on.
        SaveSlot("201", "NE", "Full", "2031-03-05T09:00", "2031-03-05T10:00")
        ' This slot lies in the following month, so it must not reach the loaded month; the
        ' single-slot assertion on the north day would fail if it did.
        SaveSlot("101", "CERT", "Available", "2031-04-04T09:00", "2031-04-04T12:00")
        Dim appointment As New DataRecord
        appointment("Clinic") = "201" : appointment("AppointmentType") = "NE" : appointment("StartTime") = "2031-03-05T09:00" : appointment("EndTime") = "2031-03-05T09:30"
        ' The appointment carries only the code "NE". The event's sub-type name, Nutrition
        ' Education, is looked up from the fixture's AppointmentType rows.
        m_Facade.Save(ClinicMasterCalendarVM.AppointmentEntity, appointment)

        Dim vm = LoadMonth(#3/1/2031#)

        Dim north = DayOf(vm, 101, #3/4/2031#)
        Assert.Equal(#3/4/2031 9:00:00 AM#, Assert.Single(north.AvailableTimeSlots).StartTime)
        Assert.Equal(#3/4/2031 12:00:00 PM#, Assert.Single(north.BlockedTimes).StartTime)
        Dim south = DayOf(vm, 201, #3/5/2031#)
        Assert.True(south.IsBlockedDay)
        Assert.Equal("Nutrition Education", Assert.Single(south.Events).EventSubType.Name)
        ' The summary has one day for each clinic on each day of the month, empty days included:
        ' 31 days × 2 clinics = 62.
        Assert.Equal(62, vm.Summary.Count)
        ' NodeList is rebuilt before it is read. It then lists one node per clinic in ascending ID
        ' order.
        vm.Summary.RefreshNodeList()
        Assert.Equal({101, 201}, vm.Summary.NodeList.Select(Function(n) n.NodeID))
    End Sub

    <Fact>
    Public Sub SelectingADayOfAnotherMonthLoadsItAndShowsThatDayOfEachClinic()
        SaveSlot("201", "NE", "Available", "2031-06-10T09:00", "2031-06-10T10:00")
        Dim vm = LoadMonth(#5/1/2031#)

        ' The selected date lies outside the displayed month and carries a time of 3 PM. Setting
        ' it loads that month, and each selected day's Date is that day at midnight.
        vm.SelectedDate = #6/10/2031 3:00:00 PM#

        Assert.Equal({101, 201}, vm.SelectedDays.Select(Function(d) d.Group.ID))
        Assert.True(vm.SelectedDays.All(Function(d) d.Date = #6/10/2031#))
        ' Index 1 is clinic 201 by the order asserted above. Only that clinic has a slot on the
        ' selected day.
        Assert.Single(vm.SelectedDays(1).AvailableTimeSlots)
    End Sub

    <Fact>
    Public Sub BookSavesOnlyAnAppointmentThatFitsAFreeSlotOfItsType()
        ' The only free slot runs 9:00–10:00, and all three candidate events below are measured
        ' against it.
        SaveSlot("101", "CERT", "Available", "2031-05-06T09:00", "2031-05-06T10:00")
        Dim vm = LoadMonth(#5/1/2031#)
        Dim cert = vm.SubTypes.First(Function(t) t.Code = "CERT")
        Dim group = DayOf(vm, 101, #5/6/2031#).Group
        Dim inside As New CalendarEvent With {.StartTime = #5/6/2031 9:00:00 AM#, .EndTime = #5/6/2031 9:30:00 AM#, .EventSubType = cert, .Group = group}
        ' This event shares 9:15–9:30 with the one above, so once that event is booked, this one
        ' no longer fits the free time.
        Dim overlapping As New CalendarEvent With {.StartTime = #5/6/2031 9:15:00 AM#, .EndTime = #5/6/2031 9:45:00 AM#, .EventSubType = cert, .Group = group}
        ' This event ends at 10:15, past the slot's 10:00 end, so it cannot fit.
        Dim overrun As New CalendarEvent With {.StartTime = #5/6/2031 9:45:00 AM#, .EndTime = #5/6/2031 10:15:00 AM#, .EventSubType = cert, .Group = group}
        vm.SelectedEvents.Add(inside)
        vm.SelectedEvents.Add(overlapping)
        vm.SelectedEvents.Add(overrun)

        vm.BookSelectedCommand.Execute(Nothing)

        ' Booking removes the booked event from the selection. The two events that failed stay
        ' selected: 3 − 1 = 2.
        Assert.Equal(2, vm.SelectedEvents.Count)
        ' The trailing * makes the StartTime criterion a prefix match, which covers every
        ' appointment of the month.
        Dim saved = m_Facade.Search(ClinicMasterCalendarVM.AppointmentEntity, New Dictionary(Of String, String) From {{"StartTime", "2031-05*"}})
        Assert.Equal("2031-05-06T09:30", Assert.Single(saved)("EndTime"))
        ' A fresh load of the month shows one event in total, so the booking reached the server
        ' and not only the first view model.
        Assert.Single(LoadMonth(#5/1/2031#).Summary.OfType(Of CalendarDay).SelectMany(Function(d) d.Events))
    End Sub

    <Fact>
    Public Sub BookingRedrawsTheDaysOfTheDayView()
        Dim vm = LoadMonth(#7/1/2031#)
        Dim raised As New List(Of String)
        AddHandler vm.PropertyChanged, Sub(s, e) raised.Add(e.PropertyName)

        ' The selection is empty, yet the command still raises a change of SelectedDays for the
        ' day view.
        vm.BookSelectedCommand.Execute(Nothing)

        Assert.Contains("SelectedDays", raised)
    End Sub

    <Fact>
    Public Sub ABookingOfTheOpenVisitsParticipantShowsInAttendanceAndTwiceADayInDuplicateAppointments()
        ' One 9:00–11:00 slot holds both 30-minute bookings added below.
        SaveSlot("101", "CERT", "Available", "2031-07-08T09:00", "2031-07-08T11:00")
        ' The Criteria helper takes alternating field names and values. Save returns the stored
        ' record, whose Id the visit then refers to.
        Dim mia = m_Facade.Save("Participant", New DataRecord With {.Fields = AppointmentScreens.Criteria("FirstName", "Mia", "LastName", "Lind")})
        ' The bookings carry no participant of their own. The attendance and duplicate views below
        ' show this participant, whose visit is the open one.
        m_Facade.Save("Visit", New DataRecord With {.Fields = AppointmentScreens.Criteria("Status", "Open", "ParticipantId", mia.Id)})
        Dim vm = LoadMonth(#7/1/2031#)
        ' The bookings are added in reverse time order. The attendance list still comes back
        ' sorted by time, 9:00 first.
        For Each start As Date In {#7/8/2031 10:00:00 AM#, #7/8/2031 9:00:00 AM#}
            vm.SelectedEvents.Add(New CalendarEvent With {.StartTime = start, .EndTime = start.AddMinutes(30), .EventSubType = vm.SubTypes(0), .Group = DayOf(vm, 101, #7/8/2031#).Group})
        Next

        vm.BookSelectedCommand.Execute(Nothing)

        Dim attendance As New AttendanceAndIssuanceViewModel(m_Facade) With {.currentDate = #7/8/2031#}
        Assert.Equal({#7/8/2031 9:00:00 AM#, #7/8/2031 10:00:00 AM#}, attendance.APPOINTMENTS.Select(Function(a) a.APPOINTMENT_TIME.Value))
        Assert.Equal({mia.Id, "Lind"}, {attendance.APPOINTMENTS(0).WIC_ID, attendance.APPOINTMENTS(0).LAST_NAME})
        ' Two bookings of one participant on the same day at the same clinic appear as two
        ' duplicate rows.
        Assert.Equal({"Mia", "Mia"}, New DuplicateAppointmentsViewModel(m_Facade, "101").DuplicateAppointments.Select(Function(a) a.CLIENT_FIRST_NAME))
    End Sub

    <Fact>
    Public Sub SubTypeFilterKeepsOnlySlotsOfTheChosenTypes()
        SaveSlot("201", "CERT", "Available", "2031-06-02T09:00", "2031-06-02T10:00")
        SaveSlot("201", "NE", "Available", "2031-06-02T10:00", "2031-06-02T11:00")
        Dim vm = LoadMonth(#6/1/2031#)
        ' The filter takes effect on the next Load, not on the days already loaded, hence the
        ' reload below.
        vm.SubTypeFilter.SelectedValues.Add(vm.SubTypes.First(Function(t) t.Code = "NE"))

        vm.Load()

        Dim slot = Assert.Single(DayOf(vm, 201, #6/2/2031#).TimeSlots)
        Assert.Equal("NE", slot.EventSubType.Code)
        ' The day's own list of sub-types is narrowed too, not just its slots.
        Assert.Equal({"NE"}, DayOf(vm, 201, #6/2/2031#).EventSubTypes.Select(Function(t) t.Code))
    End Sub

    <Fact>
    Public Sub TheTrainingCalendarShowsTheTrainingsOfTheMonthAndSkipsAnUndatedOne()
        ' The second training has an empty end time, and the third has a date that does not parse.
        For Each values In {({"2031-08-12", "09:00", "11:30", "Annex"}), ({"2031-08-12", "14:00", "", "Main hall"}), ({"2031-08-xx", "09:00", "10:00", "Lost"})}
            Dim r As New DataRecord
            r("TrainingDate") = values(0) : r("StartTime") = values(1) : r("EndTime") = values(2) : r("Location") = values(3)
            m_Facade.Save("VendorTraining", r)
        Next
        Dim vm As New VendorTrainingMasterCalendarVM(m_Facade)
        ' Setting SelectedDate alone loads the training month; this view model is never given a
        ' Load call.
        vm.SelectedDate = #8/12/2031#

        Dim trainings = Assert.Single(vm.SelectedDays).Events
        Assert.Equal({"Annex", "Main hall"}, trainings.Select(Function(e) e.Description))
        ' With no end time, the end falls one hour after the start: 14:00 + 1 h = 15:00.
        Assert.Equal(#8/12/2031 3:00:00 PM#, trainings(1).EndTime)
        ' Across the whole month only two events exist, so the undated training is dropped rather
        ' than placed on some day.
        Assert.Equal(2, vm.Summary.OfType(Of CalendarDay).Sum(Function(d) d.Events.Count))
    End Sub

    ''' <summary>
    ''' The day view's selected slots find the slot to drop by this comparer: an event of the same
    ''' times but fewer resources is another event, whichever of the two is compared first.
    ''' </summary>
    <Fact>
    Public Sub ASelectedSlotMatchesOnlyAnEventWithTheSameResources()
        Dim start = #5/6/2031 9:00:00 AM#
        Dim booked As New CalendarEvent With {.ID = "7", .StartTime = start, .EndTime = start.AddMinutes(30),
            .Resources = New List(Of CalendarResource) From {New CalendarResource With {.ID = 1}, New CalendarResource With {.ID = 2}, New CalendarResource With {.ID = 3}}}
        Dim selected As New CalendarEvent With {.ID = "7", .StartTime = start, .EndTime = start.AddMinutes(30),
            .Resources = New List(Of CalendarResource) From {New CalendarResource With {.ID = 2}, New CalendarResource With {.ID = 1}}}
        Dim comparer As New Tormevo.Clinic.View.MasterCalendarEqualityCompare.CompareAddedCalendarEvent
        Assert.False(comparer.Equals(booked, selected))
        Assert.False(comparer.Equals(selected, booked))
        ' The resource IDs now match as sets, {2, 1, 3} against {1, 2, 3}, so the order of the
        ' resources does not matter.
        selected.Resources.Add(New CalendarResource With {.ID = 3})
        Assert.True(comparer.Equals(booked, selected))
    End Sub

    <Fact>
    Public Sub TimeDurationNeverEndsBeforeItStarts()
        ' A start of 9:00 and a one-hour length give an end of 10:00.
        Dim span As New TimeDuration(#1/1/2031 9:00:00 AM#, TimeSpan.FromHours(1))
        ' An end before the start does not give a negative span; Duration is clamped to zero.
        span.EndTime = #1/1/2031 8:00:00 AM#
        Assert.Equal(TimeSpan.Zero, span.Duration)
        span.EndTime = #1/1/2031 10:00:00 AM#
        ' Moving the start past the 10:00 end drags the end along to the new start, 11:00.
        span.StartTime = #1/1/2031 11:00:00 AM#
        Assert.Equal(#1/1/2031 11:00:00 AM#, span.EndTime)
        ' The day's maximum time is its last second, 23:59:59 of today.
        Assert.Equal(Date.Today.AddDays(1).AddSeconds(-1), TimeHelper.CurrentDayMaximumTime())
    End Sub

    <Fact>
    Public Sub CompositCollectionFollowsTheRowsOfTheDayView()
        Dim rowA As New ThreadSafeObservableCollectionContainer(Of ICalendarEvent)
        Dim rowB As New ThreadSafeObservableCollectionContainer(Of ICalendarEvent)
        Dim selected As New ConvertableCompositCollection(Of ICalendarEvent)
        ' The composite lists the items of its containers in the order the containers were added:
        ' row A first, then row B.
        selected.AddContainer(rowA)
        selected.AddContainer(rowB)
        Dim first As New CalendarEvent, second As New CalendarEvent

        ' Changes go to each container's SourceCollection, and the composite follows them without
        ' being told.
        rowA.SourceCollection.Add(first)
        rowB.SourceCollection.Add(second)
        Assert.Equal({first, second}, selected.Cast(Of CalendarEvent))

        rowA.SourceCollection.Remove(first)
        Assert.Equal({second}, selected.Cast(Of CalendarEvent))
    End Sub

End Class
