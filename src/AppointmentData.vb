Imports Tormevo.Clinic.ViewModel
Imports Tormevo.Framework

''' <summary>
''' One row of the day view: the slots of one appointment sub type on the day, with the
''' tentative appointments picked in it (SelectedAvailableEvents binds two-way by default).
''' </summary>
Public Class AppointmentData
    Inherits DependencyObject

    Public Property EventSubType As CalendarEventSubType

    Public Shared ReadOnly CalendarDayDataProperty As DependencyProperty = DependencyProperty.Register("CalendarDayData", GetType(ICalendarDay), GetType(AppointmentData))
    Public Shared ReadOnly LogicalIntervalProperty As DependencyProperty = DependencyProperty.Register("LogicalInterval", GetType(TimeSpan), GetType(AppointmentData))
    Public Shared ReadOnly SlotHeightProperty As DependencyProperty = DependencyProperty.Register("SlotHeight", GetType(Double), GetType(AppointmentData))
    Public Shared ReadOnly TimeSlotActivatedCommandProperty As DependencyProperty = DependencyProperty.Register("TimeSlotActivatedCommand", GetType(ICommand), GetType(AppointmentData))
    Public Shared ReadOnly SelectedTimeSlotChangedCommandProperty As DependencyProperty = DependencyProperty.Register("SelectedTimeSlotChangedCommand", GetType(ICommand), GetType(AppointmentData))
    Public Shared ReadOnly SelectedAvailableEventsProperty As DependencyProperty = DependencyProperty.Register("SelectedAvailableEvents",
        GetType(ThreadSafeObservableCollection(Of ICalendarEvent)), GetType(AppointmentData),
        New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault))

End Class
