Imports System.Globalization
Imports Tormevo.ProxyService.FacadeProxy

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' The vendor training calendar: the master calendar with one group, vendor training, whose
    ''' days hold the VendorTraining records of the month as events (TrainingDate yyyy-MM-dd,
    ''' StartTime and EndTime h:mm, Location as the description).
    ''' </summary>
    Public Class VendorTrainingMasterCalendarVM
        Inherits ClinicMasterCalendarVM

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(facade As DataFacadeProxy)
            MyBase.New(facade)
        End Sub

#Region "Methods"
        ''' <summary>The one group of the calendar.</summary>
        Protected Overrides Function LoadGroups() As List(Of CalendarGroup)
            Return New List(Of CalendarGroup) From {New CalendarGroup With {.ID = 0, .Name = "Vendor training"}}
        End Function

        ''' <summary>
        ''' Puts each training of the month on its day; one without a readable date is left out,
        ''' one without a readable end (or ending before it starts) lasts an hour.
        ''' </summary>
        Protected Overrides Sub LoadItems(days As Dictionary(Of String, CalendarDay), first As Date)
            Dim criteria As New Dictionary(Of String, String) From {{"TrainingDate", first.ToString("yyyy-MM", CultureInfo.InvariantCulture) & "*"}}
            For Each r In m_Facade.Search(VendorAuthorizationTrainingScheduleViewModel.Entity, criteria)
                Dim trainingDate As Date, startAt As TimeSpan, endAt As TimeSpan, day As CalendarDay = Nothing
                If Not Date.TryParse(r("TrainingDate"), CultureInfo.InvariantCulture, DateTimeStyles.None, trainingDate) _
                    OrElse Not days.TryGetValue(DayKey("0", trainingDate), day) Then Continue For
                TimeSpan.TryParse(r("StartTime"), CultureInfo.InvariantCulture, startAt)
                If Not TimeSpan.TryParse(r("EndTime"), CultureInfo.InvariantCulture, endAt) OrElse endAt <= startAt Then endAt = startAt.Add(TimeSpan.FromHours(1))
                day.Events.Add(New CalendarEvent With {.ID = r.Id, .StartTime = trainingDate.Add(startAt), .EndTime = trainingDate.Add(endAt),
                               .Description = r("Location"), .Group = day.Group})
            Next
        End Sub
#End Region

    End Class

End Namespace
