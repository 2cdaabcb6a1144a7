''' <summary>
''' Interaction logic for ClinicMasterCalendar.xaml
''' </summary>
Partial Public Class ClinicMasterCalendar
    Inherits ViewBase

    ''' <summary>A double-clicked day of the mini month becomes the day shown.</summary>
    Private Sub MonthControl_CalendarDayButtonMouseDoubleClick(sender As Object, e As System.Windows.RoutedEventArgs)
        Dim button = TryCast(e.OriginalSource, FrameworkElement)
        If button IsNot Nothing AndAlso TypeOf button.DataContext Is Date AndAlso TypeOf DataContext Is ViewModel.ClinicMasterCalendarVM Then
            DirectCast(DataContext, ViewModel.ClinicMasterCalendarVM).SelectedDate = CDate(button.DataContext)
        End If
    End Sub


    ''' <summary>
    ''' MasterCalendarCtrl is assigned by InitializeComponent and is null before this call
    ''' returns.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ' DisplayDateChanged is no routed event: it is hooked on the mini month once the template is applied.
        AddHandler MasterCalendarCtrl.Loaded, Sub() AddHandler MasterCalendarCtrl.MiniMonth.DisplayDateChanged, AddressOf MonthControl_DisplayDateChanged

    End Sub

    ''' <summary>The date picked in the mini month is the day the day view shows.</summary>
    Private Sub MonthControl_SelectedDatesChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs)
        If e.AddedItems.Count > 0 AndAlso TypeOf DataContext Is ViewModel.ClinicMasterCalendarVM Then
            DirectCast(DataContext, ViewModel.ClinicMasterCalendarVM).SelectedDate = CDate(e.AddedItems(0))
        End If
    End Sub

    ''' <summary>Paging the mini month to another month loads that month.</summary>
    Private Sub MonthControl_DisplayDateChanged(sender As Object, e As System.Windows.Controls.CalendarDateChangedEventArgs)
        If e.AddedDate.HasValue AndAlso TypeOf DataContext Is ViewModel.ClinicMasterCalendarVM Then
            DirectCast(DataContext, ViewModel.ClinicMasterCalendarVM).DisplayDate = e.AddedDate.Value
        End If
    End Sub
End Class
