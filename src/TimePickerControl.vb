' Implements a time-of-day picker built from a text box, a toggle button and a popup list of
' times. GetAvailableTimeRanges produces the list from StartTime, EndTime and TimeInterval, and
' BindItemsHost shares it between the ListBox and the keyboard handlers. Typed or clicked text
' always goes through FormatAndUpdateInputbox, which parses it into hours and minutes and snaps
' the result to the nearest listed time before writing SelectedTime. The SelectedTime change
' callback then rewrites the text box in the culture's short time format. OnApplyTemplate must run
' first, because every handler uses the template parts and the list it resolves.
Imports System.Collections.ObjectModel
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input

''' <summary>
''' Represents a control that allows the user to select a time of day.
''' </summary>
Public Class TimePickerControl
    Inherits Control

#Region "Members"

    'When a Control receives a KeyUp event, a repeated event (where we ignore IsRepeat events) of the same key
    'on the same control will not generate a click command. Only respond to repeated keydowns if they happend
    'after KeyUp... Ticks from latest repeatd KeyDown event if the previous event was a KeyUp. Otherwise zero.
    Private m_keyTimestamp As Long

    'The default value of EndTime
    Private Shared ReadOnly EndTimeDefaultValue As TimeSpan = New TimeSpan(23, 59, 0)

    'The default value of StartTime
    Private Shared ReadOnly StartTimeDefaultValue As TimeSpan = New TimeSpan(0, 0, 0)

    'The default value of TimeInterval
    Private Shared ReadOnly TimeIntervalDefaultValue As TimeSpan = New TimeSpan(1, 0, 0)

#Region "Template Parts"

    Private grid As Grid

    ''' <summary>
    ''' Resolved from the "PART_Popup" template part; it stays Nothing until the template is
    ''' applied, and OnIsPopupOpenChanged checks for that before using it.
    ''' </summary>
    Private popup As Popup

    ''' <summary>
    ''' The "InputBox" template part; the SelectedTime change callback writes formatted text here,
    ''' and its LostFocus and PreviewKeyDown handlers parse and step through times.
    ''' </summary>
    Private inputBox As TextBox

    ''' <summary>
    ''' The "ToggleButtonElement" part; its Click handler flips IsPopupOpen, and its IsChecked is
    ''' kept in step with that property.
    ''' </summary>
    Private toggleButtonElement As ToggleButton

    ''' <summary>
    ''' The "ItemsHost" part; its ItemsSource is the same list instance held in availableTimeRanges,
    ''' so list indexes and displayed items match.
    ''' </summary>
    Private itemsHost As ListBox

    Private innerBorder As Border

#End Region

    ''' <summary>
    ''' Ascending times offered in the popup; keyboard stepping and the nearest-time snap in
    ''' FormatAndUpdateInputbox read it, and it is Nothing until BindItemsHost runs with an
    ''' itemsHost present.
    ''' </summary>
    Private availableTimeRanges As List(Of TimeSpan)

    ''' <summary>
    ''' Set by GetCultureToUse and only ever assigned True; when set, colons are stripped from typed
    ''' text so that parsing uses the digit-count rules.
    ''' </summary>
    Private isInvariantCulture As Boolean = False

#End Region

#Region "Dependency Props"

    ''' <summary>
    ''' Nothing means CultureInfo.CurrentCulture is used instead. There is no change callback, so
    ''' text already shown is not reformatted when this changes.
    ''' </summary>
    Public Shared ReadOnly CultureProperty As DependencyProperty = DependencyProperty.Register("Culture", GetType(CultureInfo), GetType(TimePickerControl), New PropertyMetadata(Nothing))

    ''' <summary>
    ''' Identifies the TimeInterval dependency property.
    ''' </summary>
    Public Shared ReadOnly TimeIntervalProperty As DependencyProperty = DependencyProperty.Register("TimeInterval", GetType(TimeSpan), GetType(TimePickerControl), New PropertyMetadata(CObj(TimeIntervalDefaultValue), New PropertyChangedCallback(AddressOf OnStartTimeChanged)))

    ''' <summary>
    ''' Identifies the EndTime dependency property.
    ''' </summary>
    Public Shared ReadOnly EndTimeProperty As DependencyProperty = DependencyProperty.Register("EndTime", GetType(TimeSpan), GetType(TimePickerControl), New PropertyMetadata(CObj(EndTimeDefaultValue), New PropertyChangedCallback(AddressOf OnEndTimeChanged)))

    ''' <summary>
    ''' Identifies the StartTime dependency property.
    ''' </summary>
    Public Shared ReadOnly StartTimeProperty As DependencyProperty = DependencyProperty.Register("StartTime", GetType(TimeSpan), GetType(TimePickerControl), New PropertyMetadata(CObj(StartTimeDefaultValue), New PropertyChangedCallback(AddressOf OnStartTimeChanged)))

    ''' <summary>
    ''' Identifies the SelectedTime dependency property.
    ''' </summary>
    Public Shared ReadOnly SelectedTimeProperty As DependencyProperty = DependencyProperty.Register("SelectedTime", GetType(Nullable(Of TimeSpan)), GetType(TimePickerControl), New PropertyMetadata(Nothing, New PropertyChangedCallback(AddressOf OnSelectedTimePropertyChanged)))

    Public Shared ReadOnly ClockItemSourceProperty As DependencyProperty = DependencyProperty.Register("ClockItemSource", GetType(ObservableCollection(Of TimeSpan)), GetType(TimePickerControl), New PropertyMetadata(Nothing))

#End Region

#Region "Props"

    ''' <summary>
    ''' Gets/Sets the culture. This is a dependency property.
    ''' </summary>
    Public Property Culture As CultureInfo
        Get
            Return DirectCast(GetValue(CultureProperty), CultureInfo)
        End Get
        Set(ByVal value As CultureInfo)
            SetValue(CultureProperty, value)
        End Set
    End Property


    ''' <summary>
    ''' Gets or sets the TimeSpan between timepicker times
    ''' </summary>
    ''' <value>
    ''' TimeInterval dependency property
    ''' </value>
    ''' <remarks>Identifies the TimeInterval dependency property.</remarks>
    <System.ComponentModel.TypeConverter(GetType(TimeSpanConverter))>
    Public Property TimeInterval() As TimeSpan
        Get
            Return CType(GetValue(TimeIntervalProperty), System.TimeSpan)
        End Get
        Set(ByVal value As TimeSpan)
            SetValue(TimeIntervalProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the last selectable time on the timepicker
    ''' </summary>
    ''' <value>
    ''' EndTime dependency property
    ''' </value>
    ''' <remarks>Identifies the EndTime dependency property.</remarks>
    <System.ComponentModel.TypeConverter(GetType(TimeSpanConverter))>
    Public Property EndTime() As TimeSpan
        Get
            Return CType(GetValue(EndTimeProperty), TimeSpan)
        End Get
        Set(ByVal value As TimeSpan)
            SetValue(EndTimeProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Forwards to the instance handler, which marks the time list as stale.
    ''' </summary>
    Private Shared Sub OnEndTimeChanged(ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim obj As TimePickerControl = TryCast(d, TimePickerControl)
        If (obj Is Nothing) Then
            Return
        End If

        obj.OnEndTimeChanged(e)
    End Sub

    ''' <summary>
    ''' Gets or sets the first selectable time on the timepicker
    ''' </summary>
    ''' <value>
    ''' StartTime dependency property
    ''' </value>
    ''' <remarks>Identifies the StartTime dependency property.</remarks>
    <System.ComponentModel.TypeConverter(GetType(TimeSpanConverter))>
    Public Property StartTime() As TimeSpan
        Get
            Return CType(GetValue(StartTimeProperty), TimeSpan)
        End Get
        Set(ByVal value As TimeSpan)
            SetValue(StartTimeProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Registered for both StartTime and TimeInterval, so a change to either marks the time list as
    ''' stale.
    ''' </summary>
    Private Shared Sub OnStartTimeChanged(ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim obj As TimePickerControl = TryCast(d, TimePickerControl)
        If (obj Is Nothing) Then
            Return
        End If

        obj.OnStartTimeChanged(e)
    End Sub

    ''' <summary>
    ''' Gets or sets the selected time. The user has selected this time.
    ''' </summary>
    ''' <value>
    ''' SelectedTime dependency property
    ''' </value>
    ''' <remarks>
    ''' The SelectedTime property was exposed in this way so that TwoWay binding could be used.
    ''' It is also nullable, it will have a value only if part of the DateTime is selected.
    ''' 
    ''' Identifies the SelectedTime dependency property.
    ''' </remarks>
    <System.ComponentModel.TypeConverter(GetType(TimeSpanConverter))>
    Public Property SelectedTime() As Nullable(Of TimeSpan)
        Get
            Return CType(GetValue(SelectedTimeProperty), Nullable(Of TimeSpan))
        End Get
        Set(ByVal value As Nullable(Of TimeSpan))
            SetValue(SelectedTimeProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Forwards every SelectedTime change to the instance handler that reformats the text box.
    ''' </summary>
    Private Shared Sub OnSelectedTimePropertyChanged(ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim obj As TimePickerControl = TryCast(d, TimePickerControl)

        obj.OnSelectedTimePropertyChanged(e)
    End Sub

    ''' <summary>
    ''' Gets or sets the items used to generate the content of the clock.
    ''' </summary>
    ''' <remarks>Uses ClockItemSourceProperty as the backing store.</remarks>
    Public Property ClockItemSource As ObservableCollection(Of TimeSpan)
        Get
            Return DirectCast(GetValue(ClockItemSourceProperty), ObservableCollection(Of TimeSpan))
        End Get
        Set(ByVal value As ObservableCollection(Of TimeSpan))
            SetValue(ClockItemSourceProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Registered read-only, so only this control, through OpenPopup and ClosePopup with this key,
    ''' can change IsPopupOpen.
    ''' </summary>
    Private Shared ReadOnly IsPopupOpenPropertyKey As DependencyPropertyKey = DependencyProperty.RegisterReadOnly("IsPopupOpen", GetType(Boolean), GetType(TimePickerControl), New FrameworkPropertyMetadata(False, New PropertyChangedCallback(AddressOf OnIsPopupOpenChanged)))

    ''' <summary>
    ''' Identifies the <see cref="IsPopupOpen"/> dependency property.
    ''' </summary>
    Public Shared ReadOnly IsPopupOpenProperty As DependencyProperty = IsPopupOpenPropertyKey.DependencyProperty

    ''' <summary>
    ''' Gets a value that indicates whether the <see cref="Popup"/>
    ''' is currently displayed.
    ''' </summary>
    Public ReadOnly Property IsPopupOpen As Boolean
        Get
            Return CBool(GetValue(IsPopupOpenProperty))
        End Get
    End Property

    ''' <summary>
    ''' Each IsPopupOpen change is passed to the overridable instance handler that opens or closes
    ''' the real popup.
    ''' </summary>
    Public Shared Sub OnIsPopupOpenChanged(ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim obj As TimePickerControl = TryCast(d, TimePickerControl)
        If (obj Is Nothing) Then
            Return
        End If
        obj.OnIsPopupOpenChanged(e)
    End Sub

#End Region

#Region "Default Constructor"
    ''' <summary>
    ''' Creates a new instance of the TimePicker
    ''' </summary>
    Public Sub New()
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Starts True so that the first opening of the popup builds the list of times.
    ''' </summary>
    Private m_IsTimeRageDirty As Boolean = True

    ''' <summary>
    ''' When set to True while the popup is open, the list is rebuilt at once and the flag is left
    ''' False. When the popup is closed, the rebuild waits until OnIsPopupOpenChanged next opens it.
    ''' </summary>
    Private Property IsTimeRangeDirty As Boolean
        Get
            Return m_IsTimeRageDirty
        End Get
        Set(value As Boolean)
            If value AndAlso IsPopupOpen Then
                BindItemsHost()
                m_IsTimeRageDirty = False
            Else
                m_IsTimeRageDirty = value
            End If
        End Set
    End Property

    Private Sub OnStartTimeChanged(ByVal e As DependencyPropertyChangedEventArgs)
        IsTimeRangeDirty = True
    End Sub


    Private Sub OnEndTimeChanged(ByVal e As DependencyPropertyChangedEventArgs)
        IsTimeRangeDirty = True
    End Sub

    ''' <summary>
    ''' Mirrors IsPopupOpen onto the popup and the toggle button. If the template has not been
    ''' resolved yet, it applies the template when loaded and returns without opening anything in
    ''' this call.
    ''' </summary>
    Protected Overridable Sub OnIsPopupOpenChanged(ByVal e As DependencyPropertyChangedEventArgs)
        If popup Is Nothing Then
            If IsLoaded Then
                ApplyTemplate()
            End If
            Return
        End If

        Dim isOpen = CBool(e.NewValue)

        If popup.IsOpen <> isOpen Then
            If isOpen Then
                ' Rebuilds the list only when a range property changed since the last bind.
                If IsTimeRangeDirty Then
                    BindItemsHost()
                    IsTimeRangeDirty = False
                End If
                ' Focus moves to the text box before opening only when the control already holds
                ' keyboard focus; SetFocusToListboxItem then moves it into the list.
                If IsKeyboardFocusWithin Then
                    Keyboard.Focus(inputBox)
                End If
            End If
            popup.IsOpen = isOpen
            If isOpen Then
                SetFocusToListboxItem()
            End If
        End If

        ' Keeps the toggle button's checked state in step with IsPopupOpen, including when the
        ' popup closes on lost focus or after a click.
        If Not toggleButtonElement.IsChecked = isOpen Then
            toggleButtonElement.IsChecked = isOpen
        End If
    End Sub

    Protected Overridable Sub OnSelectedTimePropertyChanged(ByVal e As DependencyPropertyChangedEventArgs)

        If inputBox IsNot Nothing Then
            If e.NewValue IsNot Nothing Then

                ' Adding the TimeSpan to DateTime.MinValue makes a DateTime so that the "t" short
                ' time pattern applies. For example, 13:30 shows as "1:30 PM" under en-US and
                ' "13:30" under the invariant culture.
                inputBox.Text = String.Format(GetCultureToUse(), "{0:t}", DateTime.MinValue.Add(CType(e.NewValue, TimeSpan)))
            Else
                inputBox.Text = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' Re-parses whatever the user typed. Any letter "a" or "p" counts as an AM or PM marker, so
    ''' "9a" becomes 9:00 and "9p" becomes 21:00. Other callers pass Nothing for e, which is never
    ''' read.
    ''' </summary>
    Private Sub InputBoxLostKeyboardFocus(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim senderBox As TextBox = TryCast(sender, TextBox)
        Dim displatText As String = senderBox.Text
        ' Under the invariant culture "13:30" becomes "1330", which then parses by digit count as
        ' 13:30.
        If displatText.Contains(":") AndAlso isInvariantCulture Then
            displatText = displatText.Replace(":", "").Trim()
        End If

        Dim hasAM As Boolean = displatText.ToLower().Contains("a")
        Dim hasPM As Boolean = displatText.ToLower().Contains("p")

        FormatAndUpdateInputbox(displatText, hasAM, hasPM)
    End Sub

    Private Sub TimePickerLostFocus(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ' The popup is closed only once focus has left the whole control, not when it moves
        ' between the control's own parts.
        If Not IsKeyboardFocusWithin Then
            ClosePopup()
        End If
    End Sub

    Private Sub ListBoxGotFocus(ByVal sender As Object, ByVal e As RoutedEventArgs)

    End Sub


    ''' <summary>
    ''' Resolves the template parts, builds the list, wires handlers, and shows the current
    ''' SelectedTime as text. The text box, toggle button and ItemsHost parts are used without null
    ''' checks here.
    ''' </summary>
    Public Overrides Sub OnApplyTemplate()
        MyBase.OnApplyTemplate()

        popup = TryCast(GetTemplateChild("PART_Popup"), Popup)

        inputBox = TryCast(GetTemplateChild("InputBox"), TextBox)
        toggleButtonElement = TryCast(GetTemplateChild("ToggleButtonElement"), ToggleButton)
        itemsHost = TryCast(GetTemplateChild("ItemsHost"), ListBox)

        BindToggleButtonEvents()
        BindItemsHost()
        BindInputTextboxEvents()

        AddHandler LostFocus, AddressOf TimePickerLostFocus
        AddHandler itemsHost.GotFocus, AddressOf ListBoxGotFocus

        AddHandler itemsHost.PreviewKeyDown, AddressOf ListBoxKeyDown
        AddHandler itemsHost.PreviewKeyUp, AddressOf ListBoxKeyUp

        AddHandler itemsHost.MouseUp, AddressOf ListBoxMouseLeftButtonUp

        ' A DateTime with zero ticks plus the TimeSpan gives a value whose time of day is the
        ' selected time; for example 9:00 formats as "9:00 AM" under en-US.
        Dim text = String.Empty
        If SelectedTime IsNot Nothing Then
            Dim d As System.DateTime = New System.DateTime()
            d = d.Add(SelectedTime.Value)
            text = d.ToString("t", GetCultureToUse())
        End If
        inputBox.Text = text
    End Sub

    Private Sub OnLostKeyboardFocusLocal(ByVal sender As Object, ByVal e As KeyboardFocusChangedEventArgs)
        ClosePopup()
    End Sub


    ''' <summary>
    ''' Ctrl+Down opens the popup. A plain Up or Down key first commits the typed text, then moves
    ''' to the previous or next listed time, wrapping at both ends. The key is not marked handled in
    ''' that case.
    ''' </summary>
    Private Sub InputBoxPreviewKeyDown(sender As Object, e As KeyEventArgs)
        If (e.Key = Key.Up OrElse e.Key = Key.Down) And availableTimeRanges.Count > 0 Then
            If Keyboard.Modifiers = ModifierKeys.Control Then
                If e.Key = Key.Down Then
                    OpenPopup()
                    e.Handled = True
                End If
            ElseIf Keyboard.Modifiers = ModifierKeys.None Then
                Dim tbx As TextBox = CType(sender, TextBox)
                InputBoxLostKeyboardFocus(sender, Nothing)
                ' Without a selection, or with one that is not in the list, index is -1. With 24
                ' hourly items, Down then gives index 0 (0:00) and Up gives -2, which wraps to 23
                ' (23:00).
                Dim index As Integer = If(SelectedTime Is Nothing, -1, availableTimeRanges.IndexOf(SelectedTime.Value))
                Select Case e.Key
                    Case Key.Up
                        index -= 1
                        If index < 0 Then index = availableTimeRanges.Count - 1
                        SelectedTime = availableTimeRanges(index)
                        Exit Select
                    Case Key.Down
                        index += 1
                        If index >= availableTimeRanges.Count Then index = 0
                        SelectedTime = availableTimeRanges(index)
                        Exit Select
                End Select
            End If
        End If
    End Sub

    ''' <summary>
    ''' Toggles from the current IsPopupOpen value rather than from the button's IsChecked, so both
    ''' stay consistent through OnIsPopupOpenChanged.
    ''' </summary>
    Private Sub OnToggleButtonChecked(sender As Object, e As RoutedEventArgs)
        If IsPopupOpen Then
            ClosePopup()
        Else
            OpenPopup()
        End If
    End Sub

    ''' <summary>
    ''' Enter accepts the highlighted time, returns focus to the text box and closes the popup. Up
    ''' and Down reuse the text box stepping logic, so the list and the text box move in the same
    ''' way.
    ''' </summary>
    Private Sub ListBoxKeyDown(sender As Object, e As KeyEventArgs)
        If e.Key = Key.Enter Then
            inputBox.Focus()
            ClosePopup()
            e.Handled = True
        ElseIf e.Key = Key.Up Or e.Key = Key.Down Then
            InputBoxPreviewKeyDown(inputBox, e)
            ' Items are boxed TimeSpan values that compare by value, so the new SelectedTime finds
            ' its own row. ContainerFromItem can return Nothing when no row container has been
            ' generated for that item, hence the check.
            itemsHost.ScrollIntoView(SelectedTime)
            Dim objContainer = itemsHost.ItemContainerGenerator.ContainerFromItem(SelectedTime)
            If objContainer IsNot Nothing Then
                CType(objContainer, ListBoxItem).Focus()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Escape is handled on key up to cancel: focus returns to the text box and the popup closes
    ''' without changing SelectedTime.
    ''' </summary>
    Private Sub ListBoxKeyUp(sender As Object, e As KeyEventArgs)
        If e.Key = Key.Escape Then
            inputBox.Focus()
            ClosePopup()
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' A click on an item's TextBlock is parsed like typed text, using the culture's AM and PM
    ''' designators as markers.
    ''' </summary>
    Private Sub ListBoxMouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs)
        Dim clickItem = TryCast(e.OriginalSource, TextBlock)
        If clickItem IsNot Nothing Then
            Dim displatText As String = clickItem.Text
            Dim dtf As DateTimeFormatInfo = GetCultureToUse().DateTimeFormat
            ' The length check is needed because Contains with an empty designator always returns
            ' True, which would mark every item as AM.
            Dim amSelect As Boolean = dtf.AMDesignator.Length > 0 AndAlso displatText.Contains(dtf.AMDesignator)
            Dim pmSelect As Boolean = dtf.PMDesignator.Length > 0 AndAlso displatText.Contains(dtf.PMDesignator)
            FormatAndUpdateInputbox(displatText, amSelect, pmSelect)
        End If
        ClosePopup()
        ' ClosePopup raises no callback when IsPopupOpen is already False, so the closing path is
        ' also run directly to clear the toggle button and keep the popup shut.
        OnIsPopupOpenChanged(New DependencyPropertyChangedEventArgs(IsPopupOpenProperty, True, False))
    End Sub
    Private Sub BindToggleButtonEvents()
        AddHandler toggleButtonElement.Click, AddressOf OnToggleButtonChecked
    End Sub


    Private Sub BindInputTextboxEvents()
        AddHandler inputBox.LostFocus, AddressOf InputBoxLostKeyboardFocus
        AddHandler inputBox.PreviewKeyDown, AddressOf InputBoxPreviewKeyDown

    End Sub

    ''' <summary>
    ''' If the computed list is empty, ItemsSource keeps its previous value while
    ''' availableTimeRanges still becomes the empty list.
    ''' </summary>
    Public Sub BindItemsHost()
        If itemsHost Is Nothing Then Return
        availableTimeRanges = GetAvailableTimeRanges()


        If availableTimeRanges IsNot Nothing AndAlso availableTimeRanges.Count > 0 Then

            itemsHost.ItemsSource = availableTimeRanges
        End If
    End Sub

    ''' <summary>
    ''' Turns free text into a time and stores it in SelectedTime. Empty text clears the selection,
    ''' and any value not in the list is snapped to the nearest listed time.
    ''' </summary>
    Private Sub FormatAndUpdateInputbox(timeText As String, hasAM As Boolean, hasPM As Boolean)
        Dim hour As Integer?, minute As Integer?
        Dim result As Integer
        If Not String.IsNullOrEmpty(timeText) Then

            'filter out all non number chars
            Dim cleanedText As String = timeText.ToLower().Replace("am", String.Empty).Replace("pm", String.Empty).Trim().Replace(" ", String.Empty)
            ' After "am" and "pm" are removed, any leftover "a" or "p" (as in "9a") is removed
            ' too. The flags passed in still carry the meaning.
            cleanedText = cleanedText.Replace("a", String.Empty).Replace("p", String.Empty)

            ' With a colon, the first two pieces are hours and minutes, and any further pieces are
            ' ignored. A piece that does not parse counts as 0, so "9:xx" gives 9:00.
            If cleanedText.IndexOf(":"c) >= 0 Then
                Dim h As String = cleanedText.Split(":"c)(0)
                Dim m As String = cleanedText.Split(":"c)(1)

                hour = If(Integer.TryParse(h, result), result, 0)
                minute = If(Integer.TryParse(m, result), result, 0)

            Else

                ' Without a colon only the first four characters count, so "123456" is read as
                ' "1234".
                If cleanedText.Length > 4 Then
                    cleanedText = cleanedText.Substring(0, 4)
                End If

                ' Odd lengths take one hour digit and even lengths take two: "930" gives 9:30,
                ' "1245" gives 12:45, "7" gives 7:00 because its empty minute part fails to parse.
                ' Any other length leaves both Nothing, and they become 0 below.
                Select Case cleanedText.Length
                    Case 1, 3
                        hour = If(Integer.TryParse(cleanedText.Substring(0, 1), result), result, 0)
                        minute = If(Integer.TryParse(cleanedText.Substring(1, cleanedText.Length - 1), result), result, 0)
                    Case 2, 4
                        hour = If(Integer.TryParse(cleanedText.Substring(0, 2), result), result, 0)
                        minute = If(Integer.TryParse(cleanedText.Substring(2, cleanedText.Length - 2), result), result, 0)
                End Select

            End If

            If hour Is Nothing Then
                hour = 0
            End If

            If minute Is Nothing Then
                minute = 0
            End If

            ' The usual 12-hour rules: 12 AM becomes 0, and a PM hour below 12 gains 12, so "3pm"
            ' gives 15:00.
            If hasAM Then
                'am
                If hour = 12 Then
                    hour = 0
                End If
            Else
                If hasPM Then
                    If hour < 12 Then
                        hour += 12
                    End If
                Else

                    ' Without a marker, an hour below the first listed hour is read as afternoon.
                    ' With StartTime 8:00, "7" becomes 19:00 and "9" stays 9:00. "12" becomes 0
                    ' when the list starts after noon.
                    If availableTimeRanges IsNot Nothing And availableTimeRanges.Count > 0 Then
                        If hour = 12 AndAlso availableTimeRanges(0).Hours > 12 Then
                            hour = 0
                        End If
                        If hour < availableTimeRanges(0).Hours Then
                            hour += 12
                        End If
                    Else
                        If hour = 12 AndAlso Not hasPM Then
                            hour = 0
                        End If
                    End If
                End If
            End If

            ' TimeSpan carries excess minutes into hours, so "975" (9 h 75 min) becomes 10:15.
            Dim selected As System.TimeSpan? = New System.TimeSpan(hour, minute, 0)

            ' Only values missing from the list are snapped. The list is ascending, and the first
            ' range stored for each distance is the one kept, so ties go to the earlier time: 9:30
            ' between hourly items 9:00 and 10:00 becomes 9:00.
            If availableTimeRanges IsNot Nothing And availableTimeRanges.Count > 0 And availableTimeRanges.IndexOf(selected) < 0 Then
                'In case no time range could be found,
                'this was logic used in the previous version, leave it here.
                Dim dictionaryGroup = New Dictionary(Of Long, TimeSpan)
                For Each timeRange As TimeSpan In availableTimeRanges
                    Dim diffTicks As Long = Math.Abs(selected.Value.Ticks - timeRange.Ticks)
                    If dictionaryGroup.ContainsKey(diffTicks) = False Then
                        dictionaryGroup.Add(diffTicks, timeRange)
                    End If
                Next
                Dim nearest = (From dictEntry In dictionaryGroup Order By dictEntry.Key Take 1).Single()
                ' Assigning an equal value raises no change callback, so the text is reformatted
                ' directly. That way input such as "930" still ends up shown as "9:30 AM".
                If SelectedTime Is Nothing OrElse SelectedTime <> nearest.Value Then
                    SelectedTime = nearest.Value
                Else
                    'If the selected seems did not change, force to refresh it
                    OnSelectedTimePropertyChanged(New DependencyPropertyChangedEventArgs(TimePickerControl.SelectedTimeProperty, nearest.Value, nearest.Value))
                End If
            Else
                ' Sets SelectedTime only when it differs from the parsed value; otherwise the
                ' handler is called directly so the text box still shows the formatted form.
                If SelectedTime Is Nothing AndAlso selected IsNot Nothing OrElse SelectedTime <> selected Then
                    SelectedTime = selected
                Else
                    'If the selected seems did not change, force to refresh it
                    OnSelectedTimePropertyChanged(New DependencyPropertyChangedEventArgs(TimePickerControl.SelectedTimeProperty, selected, selected))
                End If
            End If
        Else
            ' Clearing the text clears the selection, and an already empty selection is left
            ' alone.
            If SelectedTime IsNot Nothing Then
                SelectedTime = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' If EndTime is not after StartTime, both fall back to the defaults 0:00 and 23:59. Times are
    ''' listed from start to end inclusive, so 8:00 to 12:00 at one hour gives five items, and the
    ''' defaults give 0:00 to 23:00 (24 items).
    ''' </summary>
    Protected Overridable Function GetAvailableTimeRanges() As List(Of TimeSpan)
        Dim tr As List(Of TimeSpan) = New List(Of TimeSpan)
        Dim sTime As TimeSpan = StartTime
        Dim eTime As TimeSpan = EndTime
        If eTime <= sTime Then
            'logic to default 
            eTime = EndTimeDefaultValue
            sTime = StartTimeDefaultValue
        End If
        Dim inteval As TimeSpan = TimeInterval

        ' A zero or negative interval yields an empty list, because stepping by it would never
        ' pass the end time.
        If eTime.Ticks <> 0 AndAlso inteval.Ticks > 0 Then
            While sTime <= eTime
                tr.Add(sTime)
                sTime = sTime.Add(inteval)
            End While
        End If

        Return tr
    End Function

    ''' <summary>
    ''' Uses Culture when set, otherwise the current UI thread culture. It also records whether that
    ''' culture is the invariant culture, which affects how InputBoxLostKeyboardFocus parses text.
    ''' </summary>
    Friend Function GetCultureToUse() As CultureInfo
        Dim cultureToUse As System.Globalization.CultureInfo = If(Me.Culture, System.Globalization.CultureInfo.CurrentCulture)
        If cultureToUse.Equals(CultureInfo.InvariantCulture) Then

            isInvariantCulture = True
        End If
        Return cultureToUse
    End Function

    ''' <summary>
    ''' Sets the time and closes the popup, so the close goes through the usual IsPopupOpen path.
    ''' </summary>
    Friend Sub SetSelectedTime(ByVal time As TimeSpan)
        SelectedTime = time
        ClosePopup()
    End Sub

    ''' <summary>
    ''' Writes through the read-only key; OnIsPopupOpenChanged then does the actual opening,
    ''' rebinding and focusing.
    ''' </summary>
    Protected Sub OpenPopup()
        SetValue(IsPopupOpenPropertyKey, True)
    End Sub

    Protected Sub ClosePopup()
        SetValue(IsPopupOpenPropertyKey, False)
    End Sub

    ''' <summary>
    ''' Commits any typed text first so the highlighted row matches the text, then focuses that row.
    ''' If there is no selection, or no row container has been generated, the list itself gets
    ''' focus.
    ''' </summary>
    Private Sub SetFocusToListboxItem()
        If (IsPopupOpen) Then

            If Not String.IsNullOrEmpty(inputBox.Text) Then
                InputBoxLostKeyboardFocus(inputBox, Nothing)
            End If

            If SelectedTime IsNot Nothing Then
                itemsHost.ScrollIntoView(SelectedTime)
                Dim objContainer = itemsHost.ItemContainerGenerator.ContainerFromItem(SelectedTime)
                If objContainer IsNot Nothing Then
                    CType(objContainer, ListBoxItem).Focus()
                Else
                    itemsHost.Focus()
                End If
            Else
                itemsHost.Focus()
            End If
        Else
            itemsHost.Focus()
        End If
    End Sub

#End Region

End Class
