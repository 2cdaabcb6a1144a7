''' <summary>
''' Interaction logic for ClinicMasterCalendar.xaml
''' </summary>
Partial Public Class ClinicMasterCalendar
    Inherits ViewBase

    Private Sub MonthControl_CalendarDayButtonMouseDoubleClick(sender As Object, e As System.Windows.RoutedEventArgs)

    End Sub


    ''' <summary>
    ''' MasterCalendarCtrl is assigned by InitializeComponent and is null before this call
    ''' returns.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub MonthControl_SelectedDatesChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs)

    End Sub

    Private Sub MonthControl_DisplayDateChanged(sender As Object, e As System.Windows.Controls.CalendarDateChangedEventArgs)

    End Sub
End Class
