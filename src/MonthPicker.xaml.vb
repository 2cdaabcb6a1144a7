' Shows a month name between previous and next buttons above a grid of day buttons numbered 1 to
' 31, and writes the clicked month and day into a label. HeaderDate holds the month on display,
' and its setter keeps HeaderMonth in step with it. The constructor and the arrow handlers copy
' HeaderMonth into MonthBtn. Each day handler builds its text from MonthBtn's content, not from
' HeaderDate, so MonthBtn must be updated whenever the month changes. Initialize needs the named
' XAML elements, so it has to run after InitializeComponent.
Imports System.Windows

''' <summary>
''' Interaction logic for MonthPicker.xaml
''' </summary>
Partial Public Class MonthPickerControl

    ''' <summary>
    ''' Only the month part of this date is used on screen; the day and year are carried along but
    ''' never shown.
    ''' </summary>
    Private m_HeaderDate As Date
    ''' <summary>
    ''' Culture-specific full month name, such as "March", taken from m_HeaderDate with the "MMMM"
    ''' format.
    ''' </summary>
    Private m_HeaderMonth As String

    Public Property HeaderDate() As Date
        Get
            Return m_HeaderDate
        End Get
        Set(value As Date)
            ' Store the date first, because the next line derives the month text from it.
            m_HeaderDate = value
            ' "MMMM" gives the full month name in the current culture, so the header follows the
            ' user's language settings.
            HeaderMonth = value.ToString("MMMM")
        End Set
    End Property

    Public Property HeaderMonth() As String
        Get
            Return m_HeaderMonth
        End Get
        Set(value As String)
            m_HeaderMonth = value
        End Set
    End Property

    ''' <summary>
    ''' InitializeComponent must come first, because it creates MonthBtn and the btn1 to btn31
    ''' elements that Initialize reaches by name.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        Initialize()
    End Sub

    Private Sub Initialize()
        ' Starts the picker on the current month, with no day selected yet.
        HeaderDate = Date.Today
        HeaderMonth = HeaderDate.ToString("MMMM")
        MonthBtn.Content = HeaderMonth
        ' Every day button is labelled 1 to 31 whatever the month's length, and the day handlers
        ' read these labels back as the day number.
        For day As Integer = 1 To 31
            ' The XAML must define a Button named btn1 through btn31. If one is missing, FindName
            ' returns Nothing and setting Content throws a NullReferenceException.
            CType(FindName("btn" & day), Button).Content = day.ToString()
        Next
    End Sub


    Private Sub PreviousBtn_Click(sender As Object, e As RoutedEventArgs)
        ' DateAdd clamps the day to the target month's length. For example, March 31 minus one
        ' month gives February 28 or 29. Only the month name is shown, so this drift in the day
        ' does not change the header.
        HeaderDate = DateAdd(DateInterval.Month, -1, HeaderDate)
        HeaderMonth = HeaderDate.ToString("MMMM")
        MonthBtn.Content = HeaderMonth
    End Sub

    Private Sub NextBtn_Click(sender As Object, e As RoutedEventArgs)
        ' Moving forward also clamps the day, so January 31 becomes February 28 or 29. The year
        ' rolls over on its own, so December goes to January.
        HeaderDate = DateAdd(DateInterval.Month, 1, HeaderDate)
        HeaderMonth = HeaderDate.ToString("MMMM")
        MonthBtn.Content = HeaderMonth
    End Sub

    ''' <summary>
    ''' The label text is the month name shown on MonthBtn, a space, and this button's number, for
    ''' example "March 7". No year is included.
    ''' </summary>
    Private Sub btn1_Click(sender As Object, e As RoutedEventArgs)
        SelectedDate.Content = MonthBtn.Content.ToString & " " & btn1.Content.ToString
    End Sub

    Private Sub btn2_Click(sender As Object, e As RoutedEventArgs)
        SelectedDate.Content = MonthBtn.Content.ToString & " " & btn2.Content.ToString
    End Sub

    Private Sub btn3_Click(sender As Object, e As RoutedEventArgs)
        SelectedDate.Content = MonthBtn.Content.ToString & " " & btn3.Content.ToString
    End Sub

    Private Sub btn4_Click(sender As Object, e As RoutedEventArgs)
        SelectedDate.Content = MonthBtn.Content.ToString & " " & btn4.Content.ToString
    End Sub

    Private Sub btn5_Click(sender As Object, e As RoutedEventArgs)
        SelectedDate.Content = MonthBtn.Content.ToString & " " & btn5.Content.ToString
    End Sub

    Private Sub btn6_Click(sender As Object, e As RoutedEventArgs)
        SelectedDate.Content = MonthBtn.Content.ToString & " " & btn6.Content.ToString
    End Sub

    Private Sub btn7_Click(sender As Object, e As RoutedEventArgs)
        SelectedDate.Content = MonthBtn.Content.ToString & " " & btn7.Content.ToString
    End Sub

    Private Sub btn8_Click(sender As Object, e As RoutedEventArgs)
        SelectedDate.Content = MonthBtn.Content.ToString & " " & btn8.Content.ToString
    End Sub

    Private Sub btn9_Click(sender As Object, e As RoutedEventArgs)
        SelectedDate.Content = MonthBtn.Content.ToString & " " & btn9.Content.ToString
    End Sub

    Private Sub btn10_Click(sender As Object, e As RoutedEventArgs)
        SelectedDate.Content = MonthBtn.Content.ToString & " " & btn10.Content.ToString
    End Sub

    Private Sub btn11_Click(sender As Object, e As RoutedEventArgs)
        SelectedDate.Content = MonthBtn.Content.ToString & " " & btn11.Content.ToString
    End Sub

    Private Sub btn12_Click(sender As Object, e As RoutedEventArgs)
        SelectedDate.Content = MonthBtn.Content.ToString & " " & btn12.Content.ToString
    End Sub

    Private Sub btn13_Click(sender As Object, e As RoutedEventArgs)
        SelectedDate.Content = MonthBtn.Content.ToString & " " & btn13.Content.ToString
    End Sub

    Private Sub btn14_Click(sender As Object, e As RoutedEventArgs)
        SelectedDate.Content = MonthBtn.Content.ToString & " " & btn14.Content.ToString
    End Sub

    Private Sub btn15_Click(sender As Object, e As RoutedEventArgs)
        SelectedDate.Content = MonthBtn.Content.ToString & " " & btn15.Content.ToString
    End Sub

    Private Sub btn16_Click(sender As Object, e As RoutedEventArgs)
        SelectedDate.Content = MonthBtn.Content.ToString & " " & btn16.Content.ToString
    End Sub

    Private Sub btn17_Click(sender As Object, e As RoutedEventArgs)
        SelectedDate.Content = MonthBtn.Content.ToString & " " & btn17.Content.ToString
    End Sub

    Private Sub btn18_Click(sender As Object, e As RoutedEventArgs)
        SelectedDate.Content = MonthBtn.Content.ToString & " " & btn18.Content.ToString
    End Sub

    Private Sub btn19_Click(sender As Object, e As RoutedEventArgs)
        SelectedDate.Content = MonthBtn.Content.ToString & " " & btn19.Content.ToString
    End Sub

    Private Sub btn20_Click(sender As Object, e As RoutedEventArgs)
        SelectedDate.Content = MonthBtn.Content.ToString & " " & btn20.Content.ToString
    End Sub

    Private Sub btn21_Click(sender As Object, e As RoutedEventArgs)
        SelectedDate.Content = MonthBtn.Content.ToString & " " & btn21.Content.ToString
    End Sub

    Private Sub btn22_Click(sender As Object, e As RoutedEventArgs)
        SelectedDate.Content = MonthBtn.Content.ToString & " " & btn22.Content.ToString
    End Sub

    Private Sub btn23_Click(sender As Object, e As RoutedEventArgs)
        SelectedDate.Content = MonthBtn.Content.ToString & " " & btn23.Content.ToString
    End Sub

    Private Sub btn24_Click(sender As Object, e As RoutedEventArgs)
        SelectedDate.Content = MonthBtn.Content.ToString & " " & btn24.Content.ToString
    End Sub

    Private Sub btn25_Click(sender As Object, e As RoutedEventArgs)
        SelectedDate.Content = MonthBtn.Content.ToString & " " & btn25.Content.ToString
    End Sub

    Private Sub btn26_Click(sender As Object, e As RoutedEventArgs)
        SelectedDate.Content = MonthBtn.Content.ToString & " " & btn26.Content.ToString
    End Sub

    Private Sub btn27_Click(sender As Object, e As RoutedEventArgs)
        SelectedDate.Content = MonthBtn.Content.ToString & " " & btn27.Content.ToString
    End Sub

    Private Sub btn28_Click(sender As Object, e As RoutedEventArgs)
        SelectedDate.Content = MonthBtn.Content.ToString & " " & btn28.Content.ToString
    End Sub

    Private Sub btn29_Click(sender As Object, e As RoutedEventArgs)
        SelectedDate.Content = MonthBtn.Content.ToString & " " & btn29.Content.ToString
    End Sub

    Private Sub btn30_Click(sender As Object, e As RoutedEventArgs)
        SelectedDate.Content = MonthBtn.Content.ToString & " " & btn30.Content.ToString
    End Sub

    ''' <summary>
    ''' Every day handler follows this same pattern. Each one reads its own button's label, so the
    ''' day number comes from what Initialize wrote, not from the handler's name.
    ''' </summary>
    Private Sub btn31_Click(sender As Object, e As RoutedEventArgs)
        SelectedDate.Content = MonthBtn.Content.ToString & " " & btn31.Content.ToString
    End Sub

End Class
