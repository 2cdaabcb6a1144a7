' Holds the state behind a single calendar day view as WPF dependency properties: layout sizes,
' templates, commands, selections and the per-day data. Setting CalendarDayData runs Refresh.
' Refresh checks the day and its group, empties the rows, builds one AppointmentData per event
' subtype, and scrolls to DefaultDisplayTime. Each row is tied to this control's interval, slot
' height, commands and day through AddBindingDP, and it gets its own selection container
' registered with SelectedAvailableEvents. IsReloading brackets every rebuild, and HasData tells
' whether the current day produced rows.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input
Imports Tormevo.Clinic.ViewModel
Imports Tormevo.Model
Imports Tormevo.Framework

Public Class DayControl
  Inherits System.Windows.Controls.Control

#Region "Dependency Properties"

  ''' <summary>
  ''' Refresh sets this True on entry and back to False on each of its three return paths, so every
  ''' Refresh that finishes fires OnReloadingChanged twice.
  ''' </summary>
  Public Shared ReadOnly IsReloadingProperty As DependencyProperty = DependencyProperty.Register("IsReloading", GetType(Boolean), GetType(DayControl), New PropertyMetadata(False, AddressOf OnReloadingChanged))

  Public Shared ReadOnly DefaultDisplayTimeProperty As DependencyProperty = DependencyProperty.Register("DefaultDisplayTime", GetType(System.TimeSpan), GetType(DayControl), New PropertyMetadata(New System.TimeSpan(0, 0, 0)))


  Public Shared ReadOnly ScrollableHeightProperty As DependencyProperty = DependencyProperty.Register("ScrollableHeight", GetType(Double), GetType(DayControl))

  Public Shared ReadOnly VerticalOffsetProperty As DependencyProperty = DependencyProperty.Register("VerticalOffset", GetType(Double), GetType(DayControl), New PropertyMetadata(0.0R))

  ''' <summary>
  ''' The default is Nothing. The SelectedAvailableEvents getter replaces Nothing with a new
  ''' collection on first read, so callers never see Nothing there.
  ''' </summary>
  Public Shared ReadOnly SelectedAvailableEventsProperty As DependencyProperty = DependencyProperty.Register("SelectedAvailableEvents", GetType(ConvertableCompositCollection(Of ICalendarEvent)), GetType(DayControl), New PropertyMetadata(CType(Nothing, PropertyChangedCallback)))

  Public Shared ReadOnly SelectedEventsProperty As DependencyProperty = DependencyProperty.Register("SelectedEvents", GetType(ThreadSafeObservableCollection(Of ICalendarEvent)), GetType(DayControl), New UIPropertyMetadata(CType(Nothing, PropertyChangedCallback)))

  Public Shared ReadOnly TimeSlotActivatedCommandProperty As DependencyProperty = DependencyProperty.Register("TimeSlotActivatedCommand", GetType(ICommand), GetType(DayControl), New PropertyMetadata(CType(Nothing, PropertyChangedCallback)))

  ''' <summary>
  ''' The default is copied from AppointmentsPanel's SelectedTimeSlotChangedCommandProperty
  ''' metadata, so both properties start from the same value.
  ''' </summary>
  Public Shared ReadOnly SelectedTimeSlotChangedCommandProperty As DependencyProperty = DependencyProperty.Register("SelectedTimeSlotChangedCommand", GetType(ICommand), GetType(DayControl), New PropertyMetadata(AppointmentsPanel.SelectedTimeSlotChangedCommandProperty.DefaultMetadata.DefaultValue))

  ''' <summary>
  ''' WPF metadata defaults are shared by every instance, so all DayControls without their own
  ''' template use this one DataTemplate object. The same holds for the two template properties
  ''' below.
  ''' </summary>
  Public Shared ReadOnly AppointmentItemTemplateProperty As DependencyProperty = DependencyProperty.Register("AppointmentItemTemplate", GetType(DataTemplate), GetType(DayControl), New PropertyMetadata(New DataTemplate))

  Public Shared ReadOnly EventViewItemTemplateProperty As DependencyProperty = DependencyProperty.Register("EventViewItemTemplate", GetType(DataTemplate), GetType(DayControl), New PropertyMetadata(New DataTemplate))

  Public Shared ReadOnly ScheduledEventTemplateProperty As DependencyProperty = DependencyProperty.Register("ScheduledEventTemplate", GetType(DataTemplate), GetType(DayControl), New PropertyMetadata(New DataTemplate))

  Public Shared ReadOnly VisualIntervalProperty As DependencyProperty = DependencyProperty.Register("VisualInterval", GetType(TimeSpan), GetType(DayControl), New PropertyMetadata(New TimeSpan(0, 30, 0)))

  Public Shared ReadOnly LogicalIntervalProperty As DependencyProperty = DependencyProperty.Register("LogicalInterval", GetType(TimeSpan), GetType(DayControl), New PropertyMetadata(New TimeSpan(0, 30, 0)))

  Public Shared ReadOnly SlotHeightProperty As DependencyProperty = DependencyProperty.Register("SlotHeight", GetType(Double), GetType(DayControl), New PropertyMetadata(23.0R))

  ''' <summary>
  ''' GridLength(20) is a fixed 20-pixel width, while the event viewer's 1* default takes whatever
  ''' star space is left.
  ''' </summary>
  Public Shared ReadOnly AppointmentViewerWidthProperty As DependencyProperty = DependencyProperty.Register("AppointmentViewerWidth", GetType(GridLength), GetType(DayControl), New PropertyMetadata(New GridLength(20)))

  Public Shared ReadOnly EventViewerWidthProperty As DependencyProperty = DependencyProperty.Register("EventViewerWidth", GetType(GridLength), GetType(DayControl), New PropertyMetadata(New GridLength(1, GridUnitType.Star)))

  ''' <summary>
  ''' AffectsMeasure makes WPF re-measure the control whenever the header height changes. None of
  ''' the other properties here carry that flag.
  ''' </summary>
  Public Shared ReadOnly HeaderHeightProperty As DependencyProperty = DependencyProperty.Register("HeaderHeight", GetType(GridLength), GetType(DayControl), New FrameworkPropertyMetadata(New GridLength(25.0R), FrameworkPropertyMetadataOptions.AffectsMeasure))

  Public Shared ReadOnly EventsViewerVisibilityProperty As DependencyProperty = DependencyProperty.Register("EventsViewerVisibility", GetType(Visibility), GetType(DayControl), New FrameworkPropertyMetadata(Visibility.Visible))

  Public Shared ReadOnly AvailabilityVisibleProperty As DependencyProperty = DependencyProperty.Register("AvailabilityVisible", GetType(Visibility), GetType(DayControl), New PropertyMetadata(Visibility.Visible))

  Public Shared ReadOnly ShowFilteredAvailabilityProperty As DependencyProperty = DependencyProperty.Register("ShowFilteredAvailability", GetType(Boolean), GetType(DayControl), New PropertyMetadata(False))

  ''' <summary>
  ''' This single List is the default for every DayControl that has no value of its own, so it is
  ''' shared between instances.
  ''' </summary>
  Public Shared ReadOnly EventSubTypesToShowProperty As DependencyProperty = DependencyProperty.Register("EventSubTypesToShow", GetType(IEnumerable(Of CalendarEventSubType)), GetType(DayControl), New PropertyMetadata(New List(Of CalendarEventSubType)))

#End Region

#Region "Data Dependency Properties"

  ''' <summary>
  ''' Every assignment of a different day object runs OnCalendarDayDataPropertyChanged, which
  ''' rebuilds the rows through Refresh.
  ''' </summary>
  Public Shared ReadOnly CalendarDayDataProperty As DependencyProperty = DependencyProperty.Register("CalendarDayData", GetType(ICalendarDay), GetType(DayControl), New PropertyMetadata(Nothing, AddressOf OnCalendarDayDataPropertyChanged))

  ''' <summary>
  ''' The default is Nothing. The constructor gives each instance its own collection, so rows are
  ''' never shared between controls.
  ''' </summary>
  Public Shared ReadOnly AppointmentDataListProperty As DependencyProperty = DependencyProperty.Register("AppointmentDataList", GetType(IList(Of AppointmentData)), GetType(DayControl), New PropertyMetadata(CType(Nothing, PropertyChangedCallback)))

  Public Shared ReadOnly HasDataProperty As DependencyProperty = DependencyProperty.Register("HasData", GetType(Boolean), GetType(DayControl), New PropertyMetadata(False))

#End Region

  Public Sub New()
    ' The ThreadSafeObservableCollection is stored through the IList(Of AppointmentData) property.
    ' Refresh, Clear and UpdateAppoinmentData all assume it is present.
    AppointmentDataList = New ThreadSafeObservableCollection(Of AppointmentData)

  End Sub

#Region "Reload Indicator"

  ''' <summary>
  ''' Counts the whole logical slots that fit in 1440 minutes. With the default 30-minute interval
  ''' that gives 48, and with 45 minutes it gives 32.
  ''' </summary>
  Public ReadOnly Property LogicalDivisionsCount As Integer
    Get
      Dim minutescount As Double = 24 * 60
      Dim divisions = minutescount / LogicalInterval.TotalMinutes
      ' Floor drops partial slots before the implicit conversion to Integer, which would otherwise
      ' round. A 7-minute interval gives 205.71, which yields 205 instead of 206. A zero interval
      ' makes the Double infinite, and converting that to Integer throws OverflowException.
      Return System.Math.Floor(divisions)
    End Get
  End Property


  Public Property IsReloading As Boolean
    Get
      Return GetValue(IsReloadingProperty)
    End Get
    Set(ByVal value As Boolean)
      SetValue(IsReloadingProperty, value)
    End Set
  End Property

  ''' <summary>
  ''' The static callback WPF invokes for IsReloading. It forwards to the instance overload and
  ''' ignores objects that are not a DayControl.
  ''' </summary>
  Public Shared Sub OnReloadingChanged(ByVal d As System.Windows.DependencyObject, ByVal e As System.Windows.DependencyPropertyChangedEventArgs)
    Dim control = TryCast(d, DayControl)
    If control Is Nothing Then Return
    control.OnReloadingChanged(e)
  End Sub

  ''' <summary>
  ''' The instance hook reached from the static callback for each IsReloading change, including the
  ''' True/False pair raised by every Refresh.
  ''' </summary>
  Public Sub OnReloadingChanged(ByVal e As System.Windows.DependencyPropertyChangedEventArgs)
  End Sub

  Public Property DefaultDisplayTime As System.TimeSpan
    Get
      Return GetValue(DefaultDisplayTimeProperty)
    End Get
    Set(ByVal value As System.TimeSpan)
      SetValue(DefaultDisplayTimeProperty, value)
    End Set
  End Property

#End Region

  Public Property ScrollableHeight As Double
    Get
      Return DirectCast(GetValue(ScrollableHeightProperty), Double)
    End Get
    Set(ByVal value As Double)
      SetValue(ScrollableHeightProperty, value)
    End Set
  End Property

  Public Property VerticalOffset As Double
    Get
      Return DirectCast(GetValue(VerticalOffsetProperty), Double)
    End Get
    Set(ByVal value As Double)
      SetValue(VerticalOffsetProperty, value)
    End Set
  End Property


  Public Property SelectedAvailableEvents As ConvertableCompositCollection(Of ICalendarEvent)
    Get
      ' The stored value is Nothing until something sets it. The first read then creates a
      ' container and stores it as the local value, so later reads return that same instance.
      Dim selectedEventsContainer = GetValue(SelectedAvailableEventsProperty)
      If (selectedEventsContainer Is Nothing) Then
        Dim container = New ConvertableCompositCollection(Of ICalendarEvent)()
        SetValue(SelectedAvailableEventsProperty, container)
        Return container
      Else
        Return GetValue(SelectedAvailableEventsProperty)
      End If
    End Get
    Set(ByVal value As ConvertableCompositCollection(Of ICalendarEvent))
      SetValue(SelectedAvailableEventsProperty, value)
    End Set
  End Property


  Public Property SelectedEvents As ThreadSafeObservableCollection(Of ICalendarEvent)
    Get
      Return GetValue(SelectedEventsProperty)
    End Get
    Set(ByVal value As ThreadSafeObservableCollection(Of ICalendarEvent))
      SetValue(SelectedEventsProperty, value)
    End Set
  End Property

  Public Property TimeSlotActivatedCommand As ICommand
    Get
      Return GetValue(TimeSlotActivatedCommandProperty)
    End Get
    Set(ByVal value As ICommand)
      SetValue(TimeSlotActivatedCommandProperty, value)
    End Set
  End Property


  Public Property SelectedTimeSlotChangedCommand As ICommand
    Get
      Return GetValue(SelectedTimeSlotChangedCommandProperty)
    End Get
    Set(ByVal value As ICommand)
      SetValue(SelectedTimeSlotChangedCommandProperty, value)
    End Set
  End Property


  Public Property AppointmentItemTemplate As DataTemplate
    Get
      Return GetValue(AppointmentItemTemplateProperty)
    End Get
    Set(ByVal value As DataTemplate)
      SetValue(AppointmentItemTemplateProperty, value)
    End Set
  End Property


  Public Property EventViewItemTemplate As DataTemplate
    Get
      Return GetValue(EventViewItemTemplateProperty)
    End Get
    Set(ByVal value As DataTemplate)
      SetValue(EventViewItemTemplateProperty, value)
    End Set
  End Property

  Public Property ScheduledEventTemplate As DataTemplate
    Get
      Return GetValue(ScheduledEventTemplateProperty)
    End Get
    Set(ByVal value As DataTemplate)
      SetValue(ScheduledEventTemplateProperty, value)
    End Set
  End Property


  Public Property VisualInterval As TimeSpan
    Get
      Return GetValue(VisualIntervalProperty)
    End Get
    Set(ByVal value As TimeSpan)
      SetValue(VisualIntervalProperty, value)
    End Set
  End Property


  Public Property LogicalInterval As TimeSpan
    Get
      Return GetValue(LogicalIntervalProperty)
    End Get
    Set(ByVal value As TimeSpan)
      SetValue(LogicalIntervalProperty, value)
    End Set
  End Property


  Public Property SlotHeight As Double
    Get
      Return DirectCast(GetValue(SlotHeightProperty), Double)
    End Get
    Set(ByVal value As Double)
      SetValue(SlotHeightProperty, value)
    End Set
  End Property


  Public Property AppointmentViewerWidth As GridLength
    Get
      Return GetValue(AppointmentViewerWidthProperty)
    End Get
    Set(ByVal value As GridLength)
      SetValue(AppointmentViewerWidthProperty, value)
    End Set
  End Property

  Public Property EventViewerWidth As GridLength
    Get
      Return GetValue(EventViewerWidthProperty)
    End Get
    Set(ByVal value As GridLength)
      SetValue(EventViewerWidthProperty, value)
    End Set
  End Property


  Public Property HeaderHeight As GridLength
    Get
      Return GetValue(HeaderHeightProperty)
    End Get
    Set(ByVal value As GridLength)
      SetValue(HeaderHeightProperty, value)
    End Set
  End Property


  Public Property EventsViewerVisibility As Visibility
    Get
      Return GetValue(EventsViewerVisibilityProperty)
    End Get
    Set(ByVal value As Visibility)
      SetValue(EventsViewerVisibilityProperty, value)
    End Set
  End Property


  Public Property AvailabilityVisible As Visibility
    Get
      Return DirectCast(GetValue(AvailabilityVisibleProperty), Visibility)
    End Get
    Set(ByVal value As Visibility)
      SetValue(AvailabilityVisibleProperty, value)
    End Set
  End Property


  Public Property ShowFilteredAvailability As Boolean
    Get
      Return DirectCast(GetValue(ShowFilteredAvailabilityProperty), Boolean)
    End Get
    Set(ByVal value As Boolean)
      SetValue(ShowFilteredAvailabilityProperty, value)
    End Set
  End Property

  Public Property EventSubTypesToShow As IEnumerable(Of CalendarEventSubType)
    Get
      Return GetValue(EventSubTypesToShowProperty)
    End Get
    Set(ByVal value As IEnumerable(Of CalendarEventSubType))
      SetValue(EventSubTypesToShowProperty, value)
    End Set
  End Property

#Region "Data Properties"

  Public Property CalendarDayData As ICalendarDay
    Get
      Return GetValue(CalendarDayDataProperty)
    End Get
    Set
      SetValue(CalendarDayDataProperty, Value)
    End Set
  End Property

  ''' <summary>
  ''' CType is used rather than TryCast because this callback is registered only for DayControl, so
  ''' d is always one.
  ''' </summary>
  Private Shared Sub OnCalendarDayDataPropertyChanged(ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
    CType(d, DayControl).OnCalendarDayDataPropertyChanged(e)
  End Sub

  ''' <summary>
  ''' The rows are rebuilt before RaisePropertyChanged is called on the new day, so its listeners
  ''' run after the rows exist. The call is skipped when the new value is Nothing.
  ''' </summary>
  Protected Overridable Sub OnCalendarDayDataPropertyChanged(ByVal e As DependencyPropertyChangedEventArgs)
    Refresh()

    If CalendarDayData Is Nothing Then Return
    CalendarDayData.RaisePropertyChanged()
  End Sub

  ''' <summary>
  ''' Refresh is the single entry point for rebuilding the rows, and it sets HasData on each of its
  ''' paths. On the two early returns the rows already in AppointmentDataList are left as they are,
  ''' and only HasData changes.
  ''' </summary>
  Public Sub Refresh()
    IsReloading = True
    If CalendarDayData Is Nothing OrElse CalendarDayData.Group Is Nothing Then
      HasData = False
      IsReloading = False
      Return
    End If

    ' An Executive group with a negative ID is handled like a missing group: no rows are built and
    ' HasData is False. Group is known to be non-null here, so evaluating both sides of And is
    ' harmless.
    If CalendarDayData.Group.GroupType = CalendarGroupType.Executive And CalendarDayData.Group.ID < 0 Then
      HasData = False
      IsReloading = False
      Return
    End If

    HasData = True
    ' The list is emptied before the rows are rebuilt.
    Clear()
    RefreshAppointmentDataList()
    ' The scroll offset is the same fraction of ScrollableHeight as DefaultDisplayTime is of a
    ' day. For example, 08:00 is 480 of 1440 minutes, so with a ScrollableHeight of 900 the offset
    ' is 300. ScrollableHeight was registered without metadata, so the offset stays 0 until it is
    ' set.
    VerticalOffset = ScrollableHeight * (DefaultDisplayTime.TotalMinutes / (24 * 60))
    IsReloading = False

  End Sub

  ''' <summary>
  ''' Appends one row per event subtype, in the order CalendarDayData.EventSubTypes yields them. It
  ''' requires CalendarDayData to be non-null, which Refresh checks first. It does not clear
  ''' anything, so calling it without Clear adds a second row for each subtype.
  ''' </summary>
  Public Sub RefreshAppointmentDataList()

    For Each EventSubType In CalendarDayData.EventSubTypes
      UpdateAppoinmentData(EventSubType)
    Next

  End Sub

  ''' <summary>
  ''' Builds one row for a subtype. The row is linked to the day, the logical interval, the slot
  ''' height and both commands. Its SelectedAvailableEvents is connected to a container of its own,
  ''' and only then is the row appended to AppointmentDataList.
  ''' </summary>
  Public Sub UpdateAppoinmentData(ByVal EventSubType As CalendarEventSubType)

    Dim appointment = New AppointmentData With
     {.EventSubType = EventSubType}

    ' Each call pairs one of this control's properties with the same-named AppointmentData
    ' property, so later changes here reach every row without another Refresh.
    appointment.AddBindingDP(Me, CalendarDayDataProperty, AppointmentData.CalendarDayDataProperty)
    appointment.AddBindingDP(Me, LogicalIntervalProperty, AppointmentData.LogicalIntervalProperty)
    appointment.AddBindingDP(Me, SlotHeightProperty, AppointmentData.SlotHeightProperty)
    appointment.AddBindingDP(Me, TimeSlotActivatedCommandProperty, AppointmentData.TimeSlotActivatedCommandProperty)
    appointment.AddBindingDP(Me, SelectedTimeSlotChangedCommandProperty, AppointmentData.SelectedTimeSlotChangedCommandProperty)

    ' Each row gets a separate container, so one row's selected available events stay apart from
    ' another's until they meet in SelectedAvailableEvents.
    Dim selectedAvailibleEventsContainer As ThreadSafeObservableCollectionContainer(Of ICalendarEvent) = New ThreadSafeObservableCollectionContainer(Of ICalendarEvent)
    appointment.AddBindingDP(selectedAvailibleEventsContainer, ThreadSafeObservableCollectionContainer(Of ICalendarEvent).SourceCollectionProperty, AppointmentData.SelectedAvailableEventsProperty)
    ' Reading SelectedAvailableEvents here creates the collection if needed. Every container added
    ' here is removed in one step by ClearContainers in Clear, which keeps the collection in step
    ' with the rows.
    SelectedAvailableEvents.AddContainer(selectedAvailibleEventsContainer)

    ' The row is added last, after all its links and its container are in place.
    AppointmentDataList.Add(appointment)

  End Sub

  ''' <summary>
  ''' The row list is emptied, and the rows' containers leave SelectedAvailableEvents with them.
  ''' </summary>
  Public Sub Clear()
    AppointmentDataList.Clear()
    ' Without this step, the containers of removed rows would stay in SelectedAvailableEvents and
    ' pile up with every Refresh.
    SelectedAvailableEvents.ClearContainers()
  End Sub

  Public Property AppointmentDataList As IList(Of AppointmentData)
    Get
      Return GetValue(AppointmentDataListProperty)
    End Get
    Set
      SetValue(AppointmentDataListProperty, Value)
    End Set
  End Property

  Public Property HasData As Boolean
    Get
      Return DirectCast(GetValue(HasDataProperty), Boolean)
    End Get
    Set
      SetValue(HasDataProperty, Value)
    End Set
  End Property

#End Region

  Public Event SelectedAvailibleEventsChanged()

End Class
