' Shows one week of calendar days: from DisplayDate and FirstDayOfWeek it works out the week's
' first date, then copies the seven matching entries out of DaysSource into the read-only
' DatesDisplayed list that templates can bind to. The Loaded handler does the first calculation.
' After that, changes to DisplayDate or FirstDayOfWeek repeat it through their static callbacks,
' which forward to instance methods. Each rebuild sets FirstDateDisplayed first and then calls
' UpdateDaysDisplayed, because the latter reads the former. IsReloading is raised around each
' rebuild.
Imports System.Windows
Imports System.Windows.Input

Public Class CalendarWeekControl
    Inherits System.Windows.Controls.Control


#Region "Dependecy Properties"

    ''' <summary>
    ''' Style for the container of each day; the default is a single Style created at registration,
    ''' and as a metadata default it is shared by every instance of the control.
    ''' </summary>
    Public Shared ReadOnly DayTempateContainerProperty As DependencyProperty = _
        DependencyProperty.Register("DayTempateContainer", _
        GetType(Style), GetType(CalendarWeekControl), _
        New PropertyMetadata(New Style))
    Public Property DayTempateContainer() As Style
        Get
            Return CType(GetValue(DayTempateContainerProperty), Style)
        End Get
        Set(ByVal value As Style)
            SetValue(DayTempateContainerProperty, value)
        End Set
    End Property

    Public Shared ReadOnly DayTemplateProperty As DependencyProperty = _
        DependencyProperty.Register("DayTemplate", _
        GetType(DataTemplate), GetType(CalendarWeekControl), _
        New PropertyMetadata(New DataTemplate))

    Public Property DayTemplate() As DataTemplate
        Get
            Return CType(GetValue(DayTemplateProperty), DataTemplate)
        End Get
        Set(ByVal value As DataTemplate)
            SetValue(DayTemplateProperty, value)
        End Set
    End Property

    Public Shared ReadOnly BlockedDayTemplateProperty As DependencyProperty = _
        DependencyProperty.Register("BlockedDayTemplate", _
        GetType(DataTemplate), GetType(CalendarWeekControl), _
        New PropertyMetadata(Nothing))

    Public Property BlockedDayTemplate() As DataTemplate
        Get
            Return CType(GetValue(BlockedDayTemplateProperty), DataTemplate)
        End Get
        Set(ByVal value As DataTemplate)
            SetValue(BlockedDayTemplateProperty, value)
        End Set
    End Property

    Public Shared ReadOnly HeaderStyleProperty As DependencyProperty = _
        DependencyProperty.Register("HeaderStyle", _
        GetType(Style), GetType(CalendarWeekControl), _
        New PropertyMetadata(Nothing))

    Public Property HeaderStyle() As Style
        Get
            Return CType(GetValue(HeaderStyleProperty), Style)
        End Get
        Set(ByVal value As Style)
            SetValue(HeaderStyleProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' The default comes from TormevoDateAndTimeForView.TormevoDateTime, read once when the class
    ''' registers the property; every later change goes through OnDisplayDateChanged.
    ''' </summary>
    Public Shared ReadOnly DisplayDateProperty As DependencyProperty = _
        DependencyProperty.Register("DisplayDate", _
        GetType(DateTime), GetType(CalendarWeekControl), _
        New PropertyMetadata(Tormevo.ViewModel.TormevoDateAndTimeForView.TormevoDateTime, _
        AddressOf OnDisplayDateChanged))

    Public Property DisplayDate() As DateTime
        Get
            Return CType(GetValue(DisplayDateProperty), DateTime)
        End Get
        Set(ByVal value As DateTime)
            SetValue(DisplayDateProperty, value)

        End Set
    End Property

    ''' <summary>
    ''' Static change callback required by PropertyMetadata; it only forwards to the instance
    ''' overload and ignores any object that isn't a CalendarWeekControl.
    ''' </summary>
    Public Shared Sub OnDisplayDateChanged(ByVal d As DependencyObject, _
      ByVal e As DependencyPropertyChangedEventArgs)
        Dim aCalendarWeek As CalendarWeekControl = TryCast(d, CalendarWeekControl)
        If aCalendarWeek Is Nothing Then
            Return
        End If
        aCalendarWeek.OnDisplayDateChanged(e)
    End Sub

    Public Shared ReadOnly DaysSourceProperty As DependencyProperty = _
    DependencyProperty.Register("DaysSource", _
    GetType(IEnumerable(Of ViewModel.ICalendarDay)), _
    GetType(CalendarWeekControl), _
    New PropertyMetadata(Nothing))

    Public Property DaysSource() As IEnumerable(Of ViewModel.ICalendarDay)
        Get
            ' Created lazily: the first read on an instance with no value stores an empty
            ' ThreadSafeObservableCollection as its local value, so UpdateDaysDisplayed never
            ' queries Nothing; setting Nothing later is replaced again on the next read.
            If GetValue(DaysSourceProperty) Is Nothing Then
                SetValue(DaysSourceProperty, New Framework.ThreadSafeObservableCollection(Of ViewModel.ICalendarDay))
            End If
            Return CType(GetValue(DaysSourceProperty), IEnumerable(Of ViewModel.ICalendarDay))
        End Get
        Set(ByVal value As IEnumerable(Of ViewModel.ICalendarDay))
            SetValue(DaysSourceProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' The default is one RoutedCommand created at registration and shared by all instances that
    ''' don't set their own.
    ''' </summary>
    Public Shared ReadOnly DateSelectedCommandProperty As DependencyProperty = _
        DependencyProperty.Register("DateSelectedCommand", GetType(Windows.Input.ICommand), _
        GetType(CalendarWeekControl), New PropertyMetadata(New RoutedCommand))

    Public Property DateSelectedCommand() As Windows.Input.ICommand
        Get
            Return CType(GetValue(DateSelectedCommandProperty), Windows.Input.ICommand)
        End Get
        Set(ByVal value As Windows.Input.ICommand)
            SetValue(DateSelectedCommandProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' The key stays private, so only this class can write DatesDisplayed; outside code reads it
    ''' through the public DatesDisplayedProperty field, and FirstDateDisplayed works the same way.
    ''' </summary>
    Private Shared ReadOnly DatesDisplayedPropertyKey As DependencyPropertyKey = _
    DependencyProperty.RegisterReadOnly("DatesDisplayed", _
    GetType(IEnumerable(Of ViewModel.ICalendarDay)), _
     GetType(CalendarWeekControl), _
     New FrameworkPropertyMetadata(Nothing))

    Public Shared ReadOnly DatesDisplayedProperty As DependencyProperty = _
        DatesDisplayedPropertyKey.DependencyProperty

    Public ReadOnly Property DatesDisplayed() As IEnumerable(Of ViewModel.ICalendarDay)
        Get
            ' Gives an empty list to reads made before the first UpdateDaysDisplayed; after that
            ' the property holds the seven-entry list built there.
            If GetValue(DatesDisplayedProperty) Is Nothing Then
                SetValue(DatesDisplayedPropertyKey, New List(Of ViewModel.ICalendarDay))
            End If
            Return CType(GetValue(DatesDisplayedProperty), IEnumerable(Of ViewModel.ICalendarDay))
        End Get
    End Property

    Private Shared ReadOnly FirstDateDisplayedPropertyKey As DependencyPropertyKey = _
    DependencyProperty.RegisterReadOnly("FirstDateDisplayed", _
    GetType(DateTime), _
     GetType(CalendarWeekControl), _
     New FrameworkPropertyMetadata(Tormevo.ViewModel.TormevoDateAndTimeForView.TormevoDate))

    Public Shared ReadOnly FirstDateDisplayedProperty As DependencyProperty = _
        FirstDateDisplayedPropertyKey.DependencyProperty

    Public ReadOnly Property FirstDateDisplayed() As DateTime
        Get
            Return CType(GetValue(FirstDateDisplayedProperty), DateTime)
        End Get
    End Property

    Public Shared ReadOnly FirstDayOfWeekProperty As DependencyProperty = _
    DependencyProperty.Register("FirstDayOfWeek", _
    GetType(DayOfWeek), GetType(CalendarWeekControl), _
    New PropertyMetadata( _
        System.Windows.Controls.Calendar.FirstDayOfWeekProperty.DefaultMetadata.DefaultValue, AddressOf OFirstDayOfWeekChanged))

    Public Property FirstDayOfWeek() As DayOfWeek
        Get
            Return CType(GetValue(FirstDayOfWeekProperty), DayOfWeek)
        End Get
        Set(ByVal value As DayOfWeek)
            SetValue(FirstDayOfWeekProperty, value)
        End Set
    End Property

    Public Shared Sub OFirstDayOfWeekChanged(ByVal d As DependencyObject, _
    ByVal e As DependencyPropertyChangedEventArgs)
        Dim aCalendarWeek As CalendarWeekControl = TryCast(d, CalendarWeekControl)
        If aCalendarWeek Is Nothing Then
            Return
        End If
        aCalendarWeek.OnFirstDayOfWeekChanged(e)
    End Sub

    Public Shared ReadOnly IsReloadingProperty As DependencyProperty = _
        DependencyProperty.Register("IsReloading", _
        GetType(Boolean), GetType(CalendarWeekControl), _
        New PropertyMetadata(False))

    Public Property IsReloading() As Boolean
        Get
            Return CType(GetValue(IsReloadingProperty), Boolean)
        End Get
        Set(ByVal value As Boolean)
            SetValue(IsReloadingProperty, value)
        End Set
    End Property
#End Region

    ''' <summary>
    ''' The week is first computed here, because both change handlers return early until the control
    ''' is loaded; this is where the initial DisplayDate and FirstDayOfWeek take effect.
    ''' </summary>
    Private Sub CalendarWeekControl_Loaded(ByVal sender As System.Object, _
                ByVal e As System.Windows.RoutedEventArgs) _
            Handles Me.Loaded
        SetValue(FirstDateDisplayedPropertyKey, GetFirstDate())
        UpdateDaysDisplayed()

    End Sub

    Public Sub OnDisplayDateChanged(ByVal e As _
            System.Windows.DependencyPropertyChangedEventArgs)
        If Not IsLoaded Then
            Return
        End If
        If e.NewValue Is Nothing Then
            Return
        End If
        If Not e.OldValue Is Nothing Then
            ' Rebuilds only when the new date lies outside the week of the old date. Example: with
            ' Monday first, an old date of Wednesday the 10th gives a week starting Monday the
            ' 8th; Friday the 12th is 4 days in and returns here, while Monday the 15th is 7 days
            ' in and rebuilds.
            If Not IsDateNewWeek(CDate(e.OldValue), CDate(e.NewValue), FirstDayOfWeek) Then
                Return
            End If
        End If
        SetValue(FirstDateDisplayedPropertyKey, GetFirstDate())
        UpdateDaysDisplayed()

    End Sub

    Public Sub OnFirstDayOfWeekChanged(ByVal e As _
 System.Windows.DependencyPropertyChangedEventArgs)
        If Not IsLoaded Then
            Return
        End If
        ' A new first weekday moves the week's start even when DisplayDate is unchanged, so the
        ' first date is recomputed without any week test.
        SetValue(FirstDateDisplayedPropertyKey, GetFirstDate())
        UpdateDaysDisplayed()

    End Sub

    ''' <summary>
    ''' Searches DisplayDate and the six days before it. Any seven consecutive days contain every
    ''' weekday, so a match is always found. Example: DisplayDate a Wednesday, FirstDayOfWeek Monday
    ''' gives index -2, the Monday two days earlier. The time of day is dropped, so the result
    ''' equals the dates of the days in DaysSource.
    ''' </summary>
    Public Function GetFirstDate() As DateTime
        For aIndex As Integer = 0 To -6 Step -1
            If DisplayDate.AddDays(aIndex).DayOfWeek = FirstDayOfWeek Then
                Try
                    Return DisplayDate.AddDays(aIndex).Date
                Catch
                    Return DisplayDate.Date
                End Try
            End If
        Next
    End Function

    Public Sub UpdateDaysDisplayed()

        ' IsReloading is True for the whole rebuild and returns to False once DatesDisplayed holds
        ' the new list.
        IsReloading = True
        Dim aItemList As IList(Of ViewModel.ICalendarDay) = _
            New List(Of ViewModel.ICalendarDay)

        ' Exactly seven slots, one per day from FirstDateDisplayed onward. A day with no matching
        ' entry adds Nothing, so positions stay aligned with weekdays, and if there are duplicates
        ' only the first match is used. The comparison is an exact DateTime match, so entries must
        ' carry midnight dates like FirstDateDisplayed.
        For aIndex As Integer = 0 To 6

            aItemList.Add( _
                DaysSource.Where(Function(Day) Day.Date = _
                    FirstDateDisplayed.AddDays(aIndex)).FirstOrDefault)
        Next
        ' A new list object is stored each time, so the property value changes and bindings to
        ' DatesDisplayed refresh.
        SetValue(DatesDisplayedPropertyKey, aItemList)
        IsReloading = False

    End Sub

    ''' <summary>
    ''' Counts days from the start of the old date's week to the new date. A result from 0 to 6
    ''' means the same week, 7 or more a later week and a negative number an earlier one. It is
    ''' Shared, so it needs no control instance.
    ''' </summary>
    Public Shared Function IsDateNewWeek(ByVal OldDate As DateTime, _
    ByVal NewDate As DateTime, ByVal CurrentFirstDayOfWeek As DayOfWeek) As Boolean
        Dim aElapsedDays As Long
        aElapsedDays = DateDiff(DateInterval.Day, _
            GetFirstDate(OldDate, CurrentFirstDayOfWeek), NewDate)
        Return (aElapsedDays >= 7 OrElse aElapsedDays < 0)
    End Function

    ''' <summary>
    ''' Uses the same backward search as the instance GetFirstDate, but on the given values, and it
    ''' keeps the time of day: Thursday 14:00 with Sunday first returns the Sunday four days earlier
    ''' at 14:00.
    ''' </summary>
    Public Shared Function GetFirstDate(ByVal DateDisplayed As DateTime, _
    ByVal DayOfWeekFirst As DayOfWeek) As DateTime
        For aIndex As Integer = 0 To -6 Step -1
            If DateDisplayed.AddDays(aIndex).DayOfWeek = DayOfWeekFirst Then
                Return DateDisplayed.AddDays(aIndex)
            End If
        Next
    End Function
End Class
