' Keyboard handling and date entry for DatePicker controls, kept as a ResourceDictionary with
' event handlers. When a picker loses focus, digit-only text of four to eight characters is split
' into month, day and year by its length and leading digits, while other text goes through
' ordinary parsing; the result becomes the selection unless it falls in a blackout range. Key
' presses toggle the popup, jump to today, step the selected date by one day, or are dropped
' unless they can help type a date. GetBlackoutDates flattens the blackout ranges into Start/End
' pairs that IsBlackoutDay scans, and both handlers rebuild that list on every event.
Imports System.Windows
Imports System.Windows.Controls.Primitives
Imports System.Windows.Controls
Imports System.Windows.Input

Partial Public Class DatePickerBase
    Inherits ResourceDictionary

    Public Sub New()
        MyBase.New()

        InitializeComponent()

    End Sub


    ''' <summary>
    ''' Commits typed text to SelectedDate through SetValue when the picker loses focus; text that
    ''' yields no date or a blackout date leaves SelectedDate as it was, and the text box is not
    ''' rewritten here.
    ''' </summary>
    Private Sub OnDatepickerLostFocus(sender As Object, e As RoutedEventArgs)

        ' Stays DateTime.MinValue, the Nothing value of a Date, until a TryParse succeeds; a
        ' failed TryParse also writes MinValue, which the later checks treat as no date.
        Dim _internalDateEnteredFromKeyboard As DateTime
        Dim datePicker As DatePicker = CType(sender, DatePicker)
        Dim TextBox As DatePickerTextBox = GetNamedChild(Of DatePickerTextBox)(datePicker, "PART_TextBox")

        Dim blackoutDates As List(Of DateTime) = GetBlackoutDates(datePicker.BlackoutDates)

        Dim Value As Long
        Dim i As DateTime

        ' Value stays 0 when the text is not a whole number, for example text with slashes or
        ' letters, so such text falls to the ordinary parse in the Else branch; all-zero text goes
        ' there too.
        Long.TryParse(TextBox.Text, Value)

        If Value <> 0 Then


            ' The digit count picks the layout; lengths outside 4 to 8 parse nothing and leave the
            ' selection alone. Each built string is read by DateTime.TryParse in the current
            ' culture, so the first part is taken as the month only where that culture puts the
            ' month first.
            Select Case TextBox.Text.Length
                Case 4
                    ' Four digits are M, d, yy. A two-digit year yy becomes 20yy unless that is
                    ' more than five years past the current year, and then it becomes 19yy; for
                    ' 3199 the year 2099 is that far ahead, so the text is read as 3/1/1999.
                    If CInt("20" & TextBox.Text.Substring(2, 2)) > Date.Now.AddYears(5).Year Then
                        DateTime.TryParse(TextBox.Text.Substring(0, 1) & "/" & TextBox.Text.Substring(1, 1) & "/" & "19" & TextBox.Text.Substring(2, 2), _internalDateEnteredFromKeyboard)
                    Else
                        DateTime.TryParse(TextBox.Text.Substring(0, 1) & "/" & TextBox.Text.Substring(1, 1) & "/" & "20" & TextBox.Text.Substring(2, 2), _internalDateEnteredFromKeyboard)
                    End If
                ' Five digits with a two-digit year could be either MM d or M dd, so the leading
                ' digits decide.
                Case 5
                    If CInt("20" & TextBox.Text.Substring(3, 2)) > Date.Now.AddYears(5).Year Then
                        ' A leading 0 means a two-digit month, so 01599 becomes 01/5 with year 99.
                        If TextBox.Text.Substring(0, 1) = 0 Then
                            DateTime.TryParse(TextBox.Text.Substring(0, 2) & "/" & TextBox.Text.Substring(2, 1) & "/" & "19" & TextBox.Text.Substring(3, 2), _internalDateEnteredFromKeyboard)
                        Else
                            ' Otherwise the month is one digit when the first digit is 2 to 9,
                            ' when 1 is followed by 3 (13 cannot be a month), or when the third
                            ' digit is 0 (a day cannot be a lone 0); 31599 becomes 3/15 and 11099
                            ' becomes 1/10. Text such as 11299 fits none of these and changes
                            ' nothing.
                            If (TextBox.Text.Substring(0, 1) >= 2 AndAlso TextBox.Text.Substring(0, 1) <= 9) _
                            OrElse (TextBox.Text.Substring(0, 1) = 1 AndAlso TextBox.Text.Substring(1, 1) = 3) _
                            OrElse (TextBox.Text.Substring(0, 1) = 1 AndAlso TextBox.Text.Substring(2, 1) = 0) Then
                                DateTime.TryParse(TextBox.Text.Substring(0, 1) & "/" & TextBox.Text.Substring(1, 2) & "/" & "19" & TextBox.Text.Substring(3, 2), _internalDateEnteredFromKeyboard)
                            End If
                        End If
                    Else
                        ' Same split as the 19yy branch above, with the year placed in the 2000s.
                        If TextBox.Text.Substring(0, 1) = 0 Then
                            DateTime.TryParse(TextBox.Text.Substring(0, 2) & "/" & TextBox.Text.Substring(2, 1) & "/" & "20" & TextBox.Text.Substring(3, 2), _internalDateEnteredFromKeyboard)
                        Else
                            If (TextBox.Text.Substring(0, 1) >= 2 AndAlso TextBox.Text.Substring(0, 1) <= 9) _
                            OrElse (TextBox.Text.Substring(0, 1) = 1 AndAlso TextBox.Text.Substring(1, 1) = 3) _
                            OrElse (TextBox.Text.Substring(0, 1) = 1 AndAlso TextBox.Text.Substring(2, 1) = 0) Then
                                DateTime.TryParse(TextBox.Text.Substring(0, 1) & "/" & TextBox.Text.Substring(1, 2) & "/" & "20" & TextBox.Text.Substring(3, 2), _internalDateEnteredFromKeyboard)
                            End If
                        End If
                    End If

                ' Six digits are first read as MM dd yy with the same century rule.
                Case 6
                    If CInt("20" & TextBox.Text.Substring(4, 2)) > Date.Now.AddYears(5).Year Then
                        DateTime.TryParse(TextBox.Text.Substring(0, 2) & "/" & TextBox.Text.Substring(2, 2) & "/" & "19" & TextBox.Text.Substring(4, 2), _internalDateEnteredFromKeyboard)
                    Else
                        DateTime.TryParse(TextBox.Text.Substring(0, 2) & "/" & TextBox.Text.Substring(2, 2) & "/" & "20" & TextBox.Text.Substring(4, 2), _internalDateEnteredFromKeyboard)
                    End If

                    ' If that fails, the text is reread as M d yyyy: 131999 gives month 13 on the
                    ' first try, so it becomes 1/3/1999.
                    If _internalDateEnteredFromKeyboard = Nothing Then
                        DateTime.TryParse(TextBox.Text.Substring(0, 1) & "/" & TextBox.Text.Substring(1, 1) & "/" & TextBox.Text.Substring(2, 4), _internalDateEnteredFromKeyboard)
                    End If

                ' Seven digits use the five-digit split rules with a four-digit year from the last
                ' four characters, so 3151999 becomes 3/15/1999.
                Case 7
                    If TextBox.Text.Substring(0, 1) = 0 Then
                        DateTime.TryParse(TextBox.Text.Substring(0, 2) & "/" & TextBox.Text.Substring(2, 1) & "/" & TextBox.Text.Substring(3, 4), _internalDateEnteredFromKeyboard)
                    Else
                        If (TextBox.Text.Substring(0, 1) >= 2 AndAlso TextBox.Text.Substring(0, 1) <= 9) _
                        OrElse TextBox.Text.Substring(0, 1) = 1 AndAlso TextBox.Text.Substring(1, 1) = 3 _
                        OrElse TextBox.Text.Substring(0, 1) = 1 AndAlso TextBox.Text.Substring(2, 1) = 0 Then
                            DateTime.TryParse(TextBox.Text.Substring(0, 1) & "/" & TextBox.Text.Substring(1, 2) & "/" & TextBox.Text.Substring(3, 4), _internalDateEnteredFromKeyboard)
                        End If
                    End If

                ' Eight digits are always MM dd yyyy, so 03151999 becomes 03/15/1999.
                Case 8
                    DateTime.TryParse(TextBox.Text.Substring(0, 2) & "/" & TextBox.Text.Substring(2, 2) & "/" & TextBox.Text.Substring(4, 4), _internalDateEnteredFromKeyboard)

            End Select

            ' A blackout day or text that gave no date leaves the selection as it was.
            If _internalDateEnteredFromKeyboard = DateTime.MinValue OrElse IsBlackoutDay(blackoutDates, _internalDateEnteredFromKeyboard) Then
                Return
            End If

            datePicker.SetValue(DatePicker.SelectedDateProperty, _internalDateEnteredFromKeyboard)

        Else


            ' Empty text is skipped, so clearing the box does not clear SelectedDate here.
            If Not String.IsNullOrEmpty(TextBox.Text) Then
                If Not DateTime.TryParse(TextBox.Text, i) OrElse IsBlackoutDay(blackoutDates, i) Then
                    Return
                End If
                ' A parsed date equal to the picker's current DisplayDate is not written to
                ' SelectedDate.
                If i = datePicker.DisplayDate Then
                    Return
                Else
                    datePicker.SetValue(DatePicker.SelectedDateProperty, i)
                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' The list holds each range as a Start, End pair; a date matches when it falls inside any pair.
    ''' </summary>
    Private Function IsBlackoutDay(BlackourDays As List(Of DateTime), DateToCheck As DateTime) As Boolean
        ' Bounds are inclusive. An empty list never matches, and with an odd count the last lone
        ' entry is never read because k stops at Count - 2.
        If BlackourDays.Count < 1 Then
            Return False
        Else
            For k As Integer = 0 To BlackourDays.Count - 2 Step 2
                If DateToCheck >= BlackourDays(k) AndAlso DateToCheck <= BlackourDays(k + 1) Then Return True
            Next
            Return False
        End If
    End Function

    ''' <summary>
    ''' The Start and End of each range are collected as a pair for IsBlackoutDay.
    ''' </summary>
    Private Function GetBlackoutDates(BlackoutDays As Controls.CalendarBlackoutDatesCollection) As List(Of DateTime)
        Dim blackoutDates As New List(Of DateTime)

        ' Ranges are added in collection order, two entries each, so index k holds a Start and k +
        ' 1 its End.
        For Each range As CalendarDateRange In BlackoutDays
            blackoutDates.Add(range.Start)
            blackoutDates.Add(range.End)
        Next


        Return blackoutDates
    End Function

    ''' <summary>
    ''' Runs shortcuts on the picker and filters typed keys; setting e.Handled marks disallowed keys
    ''' so later handlers skip them.
    ''' </summary>
    Private Sub OnDatePickerKeyDown(sender As Object, e As Input.KeyEventArgs)

        Dim datePicker As DatePicker = DirectCast(sender, DatePicker)

        If datePicker Is Nothing Then Return
        Dim ThePopUp As System.Windows.Controls.Primitives.Popup = DirectCast(datePicker.Template.FindName("PART_Popup", datePicker), System.Windows.Controls.Primitives.Popup)
        Dim blackoutDates As List(Of DateTime) = GetBlackoutDates(datePicker.BlackoutDates)


        'Allow tabbing when locked down
        If CBool(datePicker.GetValue(SecurityBehaviors.GroupReadOnlyProperty)) Then
            ' Any other key returns before the shortcuts and filter below, and is not marked
            ' handled here.
            If e.Key <> Key.Tab Then
                Return
            End If
        End If

        ' C with any modifiers, or Ctrl+Down with no other modifier, toggles the calendar popup,
        ' giving it focus when it opens.
        If e.Key = Key.C Or (e.Key = Key.Down AndAlso Keyboard.Modifiers = ModifierKeys.Control) Then

            If ThePopUp.IsOpen = True Then
                ThePopUp.IsOpen = False
            Else
                ThePopUp.IsOpen = True
                ThePopUp.Focus()
            End If

        ElseIf (e.Key = Key.T AndAlso (Keyboard.Modifiers And (ModifierKeys.Control Or ModifierKeys.Shift)) = (ModifierKeys.Control Or ModifierKeys.Shift)) Then
            ' Ctrl+Shift+T (other modifiers allowed) clears the date first, so when today is a
            ' blackout day the picker ends up empty rather than keeping its old value.
            datePicker.SelectedDate = Nothing
            If IsBlackoutDay(blackoutDates, DateTime.Today.Date) Then
                Return
            End If
            datePicker.SelectedDate = DateTime.Today.Date
        Else
            'Handles Up/down key
            If e.Key = Key.Up OrElse e.Key = Key.Down Then
                ' Stepping needs an existing selection and a closed popup; while the popup is open
                ' the arrows do nothing here.
                If datePicker.SelectedDate.HasValue AndAlso ThePopUp.IsOpen = False Then
                    Dim selectedDate As DateTime = datePicker.SelectedDate.Value
                    If e.Key = Key.Up Then
                        ' A blackout neighbour stops the step instead of skipping past it, so the
                        ' arrows cannot carry the date across a blackout range.
                        If IsBlackoutDay(blackoutDates, selectedDate.AddDays(1)) Then
                            Return
                        End If
                        datePicker.SetValue(DatePicker.SelectedDateProperty, selectedDate.AddDays(1))
                    ElseIf e.Key = Key.Down AndAlso selectedDate <> DateTime.MinValue Then
                        If IsBlackoutDay(blackoutDates, selectedDate.AddDays(-1)) Then
                            Return
                        End If
                        datePicker.SetValue(DatePicker.SelectedDateProperty, selectedDate.AddDays(-1))
                    End If
                End If
            Else
                'This handles all other keys including Numeric keypad digits
                Dim shift As Boolean = (Keyboard.Modifiers And ModifierKeys.Shift) <> 0
                Dim ctrl As Boolean = (Keyboard.Modifiers And ModifierKeys.Control) <> 0

                ' Allowed are unshifted and numpad digits, separators (Divide, Subtract, Decimal,
                ' period, minus and Oem2, the slash key on US layouts), editing and navigation
                ' keys, Enter, Tab, and any key with Ctrl held. Every other key is marked handled,
                ' so Shift+digit symbols and letters reaching this branch are dropped.
                If Not (((e.Key >= Key.D0 AndAlso e.Key <= Key.D9) AndAlso Not shift) OrElse (e.Key = Key.Back OrElse e.Key = Key.Delete) OrElse (e.Key = Key.Left OrElse e.Key = Key.Right) OrElse e.Key = Key.Tab OrElse e.Key = Key.Home OrElse e.Key = Key.End OrElse e.Key = Key.Enter OrElse e.Key = Key.Divide OrElse e.Key = Key.Subtract OrElse e.Key = Key.Decimal OrElse (e.Key = Key.OemPeriod AndAlso Not shift) OrElse (e.Key = Key.OemMinus AndAlso Not shift) OrElse (e.Key = Key.Oem2 AndAlso Not shift) OrElse (e.Key >= Key.NumPad0 AndAlso e.Key <= Key.NumPad9) OrElse ctrl) Then
                    e.Handled = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Starts the popup calendar's DisplayDate from the view model's clock rather than the machine
    ''' date, and subscribes to its selection changes.
    ''' </summary>
    Private Sub OnDatePickerLoaded(sender As Object, e As RoutedEventArgs)

        Dim datePicker As DatePicker = CType(sender, DatePicker)

        ' get the date picker's popup and get the child calendar control from it
        Dim datePickerPopup As Popup = DirectCast(datePicker.Template.FindName("PART_Popup", datePicker), Popup)
        Dim calendar As Calendar
        ' Without a PART_Popup in the template, neither step happens.
        If datePickerPopup IsNot Nothing Then
            calendar = CType(datePickerPopup.Child, Calendar)

            'Use the global clock time to set the displaydate for the calendar control
            calendar.DisplayDate = Tormevo.ViewModel.TormevoDateAndTimeForView.TormevoDate
            AddHandler calendar.SelectedDatesChanged, AddressOf OnCalendarSelectedDateChanged

        End If

    End Sub

    ''' <summary>
    ''' Only a cleared selection acts; choosing a new date leaves DisplayDate to the calendar.
    ''' </summary>
    Private Sub OnCalendarSelectedDateChanged(sender As Object, e As SelectionChangedEventArgs)
        ' if the calendars selected date was removed
        ' then reset it to the control's displaydate
        Dim cal As Calendar = DirectCast(sender, Calendar)
        If Not cal.SelectedDate.HasValue Then
            ' This resets to the machine's today, not the TormevoDate used on load.
            cal.DisplayDate = DateTime.Today.Date
        End If
    End Sub


End Class
