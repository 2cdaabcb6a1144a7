Option Explicit On
Option Infer Off
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports Tormevo.Clinic.ViewModel

''' <summary>
''' Places itself in an OrientationGrid by writing LayoutIndex and LayoutSpan from its times and
''' LogicalInterval. Derived controls react through the Overridable change hooks.
''' </summary>
Public Class CalendarTimeSlotButtonBase
    Inherits Button
    Implements IDuration

    Private m_Index As Integer

    Sub New()
        ' Loaded can fire again when the control re-enters the visual tree, so the layout is
        ' recomputed each time.
        AddHandler Me.Loaded, AddressOf OnControlLoaded
    End Sub
    Public Shared ReadOnly ApplyDefaultStyleProperty As DependencyProperty =
        DependencyProperty.Register("ApplyDefaultStyle", GetType(Boolean), GetType(CalendarTimeSlotButtonBase), New PropertyMetadata(True))
    ''' <summary>
    ''' A metadata default is one instance shared by every slot that has no SlotType set.
    ''' AffectsMeasure means that changing SlotType invalidates measure.
    ''' </summary>
    Public Shared ReadOnly SlotTypeProperty As DependencyProperty =
        DependencyProperty.Register("SlotType", GetType(ICalendarSlotType), GetType(CalendarTimeSlotButtonBase),
                                    New FrameworkPropertyMetadata(New CalendarSlotTypeDefault With {.PrecedenceID = -1, .IsAvailable = False, .Name = "DefaultTimeSlot"},
                                                                  FrameworkPropertyMetadataOptions.AffectsMeasure,
                                                                  AddressOf OnSlotTypeChanged))
    Public Shared ReadOnly IsSelectedProperty As DependencyProperty =
        DependencyProperty.Register("IsSelected", GetType(Boolean), GetType(CalendarTimeSlotButtonBase), New PropertyMetadata(False))
    Public Shared ReadOnly LogicalIntervalProperty As DependencyProperty =
        DependencyProperty.Register("LogicalInterval", GetType(TimeSpan), GetType(CalendarTimeSlotButtonBase), New PropertyMetadata(New TimeSpan(0, 15, 0), AddressOf OnLogicalIntervalChanged))
    ''' <summary>
    ''' Nothing for a Date gives DateTime.MinValue, so an unset StartTime or EndTime reads as
    ''' MinValue rather than null.
    ''' </summary>
    Public Shared ReadOnly StartTimeProperty As DependencyProperty =
        DependencyProperty.Register("StartTime", GetType(Date), GetType(CalendarTimeSlotButtonBase), New PropertyMetadata(Nothing, AddressOf OnStartTimeChanged))
    Public Shared ReadOnly EndTimeProperty As DependencyProperty =
        DependencyProperty.Register("EndTime", GetType(Date), GetType(CalendarTimeSlotButtonBase), New PropertyMetadata(Nothing, AddressOf OnEndTimeChanged))
    ''' <summary>
    ''' Callbacks are registered with this owner type, so the cast holds for every sender.
    ''' </summary>
    Public Shared Sub OnSlotTypeChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        CType(d, CalendarTimeSlotButtonBase).OnSlotTypeChanged(e)
    End Sub
    Public Shared Sub OnLogicalIntervalChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        ' e.NewValue is an Object, narrowed implicitly to the parameter type.
        CType(d, CalendarTimeSlotButtonBase).OnLogicalIntervalChanged(e.NewValue)
    End Sub
    Public Shared Sub OnStartTimeChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        CType(d, CalendarTimeSlotButtonBase).OnStartTimeChanged(e.NewValue)
    End Sub
    Public Shared Sub OnEndTimeChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        CType(d, CalendarTimeSlotButtonBase).OnEndTimeChanged(e.NewValue)
    End Sub
    Protected Overridable Sub OnSlotTypeChanged(e As DependencyPropertyChangedEventArgs)
        ' Leave default implementation empty.
    End Sub
    Public Overridable Sub OnLogicalIntervalChanged(Value As TimeSpan)
        ' Place holder to ensure LogicalInterval is known before
        ' we start dealing with calculations, particularly,
        ' GetLogicalIndex usage. Derived controls may need it.
    End Sub
    Public Overridable Sub OnStartTimeChanged(e As DateTime)
        If Not UpdatingLayout Then
            UpdateLayoutDetails()
        End If
    End Sub
    Public Overridable Sub OnEndTimeChanged(e As DateTime)
        UpdateLayoutDetails()
    End Sub
    ''' <summary>
    ''' Event handler for the control's Loaded event.
    ''' </summary>
    ''' <parameter name="sender">The sender object.</parameter>
    ''' <parameter name="e">The event args.</parameter>
    ''' <remarks></remarks>
    Protected Sub OnControlLoaded(sender As Object, e As RoutedEventArgs)
        ' Calls made before loading return early, so values set during construction or XAML
        ' parsing are applied only here.
        UpdateLayoutDetails()
    End Sub
    Public Overrides Sub OnApplyTemplate()
        MyBase.OnApplyTemplate()
    End Sub
    ''' <summary>
    ''' This property must be set to True whenever the control is in the process of updating its layout.
    ''' Doing this prevents performing updates on another dependency property until it is set back to
    ''' False. Typically, derived controls are responsible for setting this property.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Property UpdatingLayout() As Boolean
        Get
            Return m_UpdatingLayout
        End Get
        Set(value As Boolean)
            ' Only a real transition acts, so setting the same value twice never triggers an
            ' extra update.
            If m_UpdatingLayout = value Then Return
            m_UpdatingLayout = value
            ' Setting True only suppresses updates. Clearing it runs one update that covers
            ' every change made while it was set.
            If value Then Return
            UpdateLayoutDetails()
        End Set
    End Property
    Private m_UpdatingLayout As Boolean = False
    ''' <summary>
    ''' Gets the index of the TimeSlot within a Calendar.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property Index() As Integer
        Get
            ' Computed again on every read from the current LogicalInterval. Nothing is
            ' cached.
            Return Me.GetLogicalIndex(LogicalInterval)
        End Get
    End Property
    ''' <summary>
    ''' Gets the length of the TimeSlot in terms of the number intervals
    ''' within a Calendar day.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property Span() As Integer
        Get
            Return Me.IntervalSpan(LogicalInterval)
        End Get
    End Property
    ''' <summary>
    ''' Gets the Duration of the TimeSlot in the form of a TimeSpan.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property Duration() As TimeSpan
        Get
            Return Me.Length
        End Get
    End Property
    ''' <summary>
    ''' Gets or sets a value indicating whether a default style is applied to the TimeSlot;
    ''' the default value is True.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property ApplyDefaultStyle() As Boolean
        Get
            ' GetValue returns Object; this implicit narrowing compiles only with Option
            ' Strict off.
            Return GetValue(ApplyDefaultStyleProperty)
        End Get
        Set(value As Boolean)
            SetValue(ApplyDefaultStyleProperty, value)
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the SlotType for a CalendarTimeSlot.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property SlotType() As ICalendarSlotType
        Get
            Return GetValue(SlotTypeProperty)
        End Get
        Set(value As ICalendarSlotType)
            SetValue(SlotTypeProperty, value)
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets a value indicating whether the TimeSlot is selected;
    ''' the default value is False.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property IsSelected() As Boolean
        Get
            Return GetValue(IsSelectedProperty)
        End Get
        Set(value As Boolean)
            SetValue(IsSelectedProperty, value)
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the LogicalInterval in terms of TimeSpan, that
    ''' determines the length of an interval for a TimeSlot;
    ''' the default value is 15 minutes.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Overridable Property LogicalInterval() As TimeSpan
        Get
            Return GetValue(LogicalIntervalProperty)
        End Get
        Set(value As TimeSpan)
            ' Skipping SetValue for an equal value leaves any existing local value or binding
            ' in place.
            If CType(GetValue(LogicalIntervalProperty), TimeSpan) = value Then Return
            SetValue(LogicalIntervalProperty, value)
        End Set
    End Property
    Public Overridable Property StartTime() As Date Implements IDuration.StartTime
        Get
            Return GetValue(StartTimeProperty)
        End Get
        Set(value As Date)
            SetValue(StartTimeProperty, value)
        End Set
    End Property
    Public Overridable Property EndTime() As Date Implements IDuration.EndTime
        Get
            Return GetValue(EndTimeProperty)
        End Get
        Set(value As Date)
            SetValue(EndTimeProperty, value)
        End Set
    End Property
    ''' <summary>
    ''' Updates the Grid.Row and Grid.RowSpan attached properties to align the control
    ''' vertically within the Grid. Typically this method is called whenever needed when the
    ''' Start and/or End times of the calendar item has changed, when an internal
    ''' size change is made, or when the layout root is resized due to changes to the
    ''' overall space available for the control's display.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overridable Sub UpdateLayoutDetails()
        ' Returns until the control is loaded and while a layout update is in progress. Those
        ' changes are applied later, from OnControlLoaded or by clearing UpdatingLayout.
        If Not (IsLoaded = True) Or m_UpdatingLayout Then Return

        ' Index and Span both use the same LogicalInterval, so a row and its span stay on one
        ' grid scale.
        SetValue(OrientationGrid.LayoutIndexProperty, Index)
        SetValue(OrientationGrid.LayoutSpanProperty, Span)
    End Sub
End Class
