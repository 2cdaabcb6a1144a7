' Month view whose blackout dates follow the DaysSource list. Assigning DaysSource collects the
' days flagged IsBlockedDay. It clears the selection if the selected date is one of them, then
' replaces BlackoutDates with one single-day range per blocked day. It also exposes templates for
' normal and blocked days, both defaulting to application resources read when the type is first
' used. The read-only flag IsBlockedDayTemplateSupplied changes only when BlockedDayTemplate
' changes, so it stays False while the resource default is in effect.
Imports System.Windows
Imports System.Windows.Controls

Public Class MonthControl
    Inherits CalendarSelectionSafe
    ''' <summary>
    ''' Only assigning a new value runs the callback. Changes made inside the same collection do not
    ''' update the blackout dates.
    ''' </summary>
    Public Shared ReadOnly DaysSourceProperty As DependencyProperty =
            DependencyProperty.Register(
                "DaysSource",
                GetType(IEnumerable(Of ViewModel.ICalendarDay)),
                GetType(MonthControl),
                New FrameworkPropertyMetadata(Nothing, AddressOf OnDaysSourcePropertyChanged)
            )

    Public Property DaysSource As IEnumerable(Of ViewModel.ICalendarDay)
        Get
            Return CType(GetValue(DaysSourceProperty), IEnumerable(Of ViewModel.ICalendarDay))
        End Get
        Set(value As IEnumerable(Of ViewModel.ICalendarDay))
            SetValue(DaysSourceProperty, value)
        End Set
    End Property

    Private Shared Sub OnDaysSourcePropertyChanged(d As DependencyObject,
                                                   e As DependencyPropertyChangedEventArgs)
        CType(d, MonthControl).OnDaysSourcePropertyChanged(e)
    End Sub

    Private Sub OnDaysSourcePropertyChanged(e As DependencyPropertyChangedEventArgs)
        Dim Days As IEnumerable(Of ViewModel.ICalendarDay) = CType(e.NewValue, IEnumerable(Of ViewModel.ICalendarDay))
        ' A Nothing source leaves the existing blackout dates untouched.
        If Days IsNot Nothing Then
            ' Null entries are skipped so that reading IsBlockedDay cannot fail on them.
            Dim BlockedDays As List(Of ViewModel.ICalendarDay) = (From d In Days
                                                                  Where d IsNot Nothing _
                                                                  AndAlso d.IsBlockedDay).ToList()
            ' The selection is cleared before the blackouts are rebuilt, so the selected date is
            ' never one that is about to be blacked out.
            If SelectedDate IsNot Nothing Then
                Dim SelectedDay As ViewModel.ICalendarDay = (From d In BlockedDays
                                                             Where d IsNot Nothing _
                                                             AndAlso d.Date = SelectedDate).FirstOrDefault()
                If SelectedDay IsNot Nothing Then
                    SelectedDate = Nothing
                End If
            End If

            ' Clearing replaces the whole set, so days that are no longer blocked in the new
            ' source become selectable again.
            BlackoutDates.Clear()
            For Each Day As ViewModel.ICalendarDay In BlockedDays
                ' Each blocked day gets its own range, and consecutive days are not merged.
                BlackoutDates.Add(New CalendarDateRange(Day.Date))
            Next
        End If
    End Sub

    ''' <summary>
    ''' The ResourceDictionary indexer returns Nothing for a missing key. DefaultDayTemplate exposes
    ''' this value so callers can restore it.
    ''' </summary>
    Private Shared m_DefaultDayTemplate As DataTemplate =
            CType(Application.Current.Resources("DefaultCalendarDayButtonTemplate"), DataTemplate)

    Public Shared ReadOnly DayTemplateProperty As DependencyProperty =
            DependencyProperty.Register(
                "DayTemplate",
                GetType(DataTemplate),
                GetType(MonthControl),
                New FrameworkPropertyMetadata(m_DefaultDayTemplate)
            )
    Public Property DayTemplate As DataTemplate
        Get
            Return CType(GetValue(DayTemplateProperty), DataTemplate)
        End Get
        Set(value As DataTemplate)
            SetValue(DayTemplateProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Property DefaultDayTemplate As DataTemplate
        Get
            Return m_DefaultDayTemplate
        End Get
    End Property

    ''' <summary>
    ''' Setting the default from metadata does not run the change callback, so
    ''' IsBlockedDayTemplateSupplied is not set by it.
    ''' </summary>
    Public Shared ReadOnly BlockedDayTemplateProperty As DependencyProperty =
            DependencyProperty.Register(
                "BlockedDayTemplate",
                GetType(DataTemplate),
                GetType(MonthControl),
                New FrameworkPropertyMetadata(DirectCast(Application.Current.Resources("BlockedDayTemplate"), DataTemplate),
                                              AddressOf OnBlockedDayTemplatePropertyChanged)
            )

    Public Property BlockedDayTemplate As DataTemplate
        Get
            Return CType(GetValue(BlockedDayTemplateProperty), DataTemplate)
        End Get
        Set(value As DataTemplate)
            SetValue(BlockedDayTemplateProperty, value)
        End Set
    End Property

    Private Shared Sub OnBlockedDayTemplatePropertyChanged(d As DependencyObject,
                                                           e As DependencyPropertyChangedEventArgs)
        CType(d, MonthControl).OnBlockedDayTemplatePropertyChanged(e)
    End Sub

    ''' <summary>
    ''' Setting BlockedDayTemplate to Nothing turns the flag back to False.
    ''' </summary>
    Private Sub OnBlockedDayTemplatePropertyChanged(e As DependencyPropertyChangedEventArgs)
        Dim NewValue As DataTemplate = CType(e.NewValue, DataTemplate)
        IsBlockedDayTemplateSupplied = (NewValue IsNot Nothing)
    End Sub

    ''' <summary>
    ''' The key stays private, so only this class can set the value, while outside code can still
    ''' read it or bind to it.
    ''' </summary>
    Private Shared ReadOnly IsBlockedDayTemplateSuppliedPropertyKey As DependencyPropertyKey =
        DependencyProperty.RegisterReadOnly(
            "IsBlockedDayTemplateSupplied",
            GetType(Boolean),
            GetType(MonthControl),
            New FrameworkPropertyMetadata(False)
        )

    Public Shared ReadOnly IsBlockedDayTemplateSuppliedProperty As DependencyProperty =
            IsBlockedDayTemplateSuppliedPropertyKey.DependencyProperty

    Public Property IsBlockedDayTemplateSupplied As Boolean
        Get
            Return CType(GetValue(IsBlockedDayTemplateSuppliedProperty), Boolean)
        End Get
        Private Set(value As Boolean)
            SetValue(IsBlockedDayTemplateSuppliedPropertyKey, value)
        End Set
    End Property

    ''' <summary>
    ''' Visible by default.
    ''' </summary>
    Public Shared ReadOnly PreviousNextHeaderButtonsVisibleProperty As DependencyProperty =
        DependencyProperty.Register(
            "PreviousNextHeaderButtonsVisible",
            GetType(Boolean),
            GetType(MonthControl),
            New FrameworkPropertyMetadata(True)
        )

    Public Property PreviousNextHeaderButtonsVisible As Boolean
        Get
            Return CType(GetValue(PreviousNextHeaderButtonsVisibleProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(PreviousNextHeaderButtonsVisibleProperty, value)
        End Set
    End Property
End Class
