' A WPF user control for choosing a stretch of time between Minimum and Maximum, held as an
' ITimeDuration in Value. LowerSlider and UpperSlider carry DateTime values as tick counts. Their
' ValueChanged handlers, attached once the control has loaded, keep the two sliders at least one
' second apart and copy the result into Value. A grip element covers the chosen band and can be
' dragged to shift the whole span without changing its length. Value is edited in place rather
' than reassigned, so each change is announced through PropertyChanged, and
' ReCalculateGripPosition redraws the grip from Value, Minimum, Maximum and the lower slider's
' width.
Imports Tormevo.Clinic.ViewModel
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Public Class DateRangeSlider
    Inherits UserControl
    Implements INotifyPropertyChanged
    Public Sub New()
        InitializeComponent()

        ' Gives each instance its own one-hour span starting at the current time; the grip's first
        ' placement is derived from it.
        Value = New TimeDuration(DateTime.Now, New TimeSpan(1, 0, 0))

        ' Slider ValueChanged and SizeChanged handlers are attached only in Slider_Loaded, while
        ' the grip's mouse handlers are attached here, so dragging works before the control has
        ' loaded.
        AddHandler Me.Loaded, AddressOf Slider_Loaded

        AddHandler Part_Grip.MouseLeftButtonDown, AddressOf Grip_MouseLeftButtonDown
        AddHandler Part_Grip.MouseMove, AddressOf Grip_MouseMove
        AddHandler Part_Grip.MouseLeftButtonUp, AddressOf Grip_MouseLeftButtonUp

        ' Before layout the widths are zero, so ReCalculateGripPosition falls back to a one-pixel
        ' track: 0 minus 15 is clamped to 1. Slider_Loaded and SizeChanged run it again with real
        ' sizes.
        ReCalculateGripPosition()
    End Sub

    ''' <summary>
    ''' Orientation selects whether grip drags read horizontal or vertical mouse movement;
    ''' AffectsParentMeasure asks the parent to re-measure when it changes.
    ''' </summary>
    Public Shared OrientationProperty As DependencyProperty = DependencyProperty.Register("Orientation", GetType(Orientation), GetType(DateRangeSlider), New FrameworkPropertyMetadata(Orientation.Horizontal, FrameworkPropertyMetadataOptions.AffectsParentMeasure, AddressOf OnOrientationPropertyChanged))
    ''' <summary>
    ''' Gets or sets the orientation.
    ''' </summary>
    Public Property Orientation() As Orientation
        Get
            Return CType(GetValue(OrientationProperty), Orientation)
        End Get
        Set(value As Orientation)
            SetValue(OrientationProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Orientation property changed handler.
    ''' </summary>
    ''' <param name="d">DateRangeSlider that changed its Orientation.</param>
    ''' <param name="e">Event arguments.</param>
    Protected Shared Sub OnOrientationPropertyChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        ' Dependency property callbacks are shared, so the sender is cast back to this control to
        ' reach the instance handler.
        CType(d, DateRangeSlider).OnOrientationPropertyChanged(e)
    End Sub

    Public Sub OnOrientationPropertyChanged(e As DependencyPropertyChangedEventArgs)
    End Sub

    ''' <summary>
    ''' Read by LowerSlider_ValueChanged to choose between pushing the upper slider along or moving
    ''' only the start; cleared and set again by the upper lock handler.
    ''' </summary>
    Public Shared ReadOnly IsUpperSliderEnabledProperty As DependencyProperty = DependencyProperty.Register("IsUpperSliderEnabled", GetType(Boolean), GetType(DateRangeSlider), New UIPropertyMetadata(True))
    Public Property IsUpperSliderEnabled() As Boolean
        Get
            Return CBool(GetValue(IsUpperSliderEnabledProperty))
        End Get
        Set(value As Boolean)
            SetValue(IsUpperSliderEnabledProperty, value)
        End Set
    End Property


    ''' <summary>
    ''' Toggled by OnIsLowerValueLockedToMinChanged together with the lock.
    ''' </summary>
    Public Shared ReadOnly IsLowerSliderEnabledProperty As DependencyProperty = DependencyProperty.Register("IsLowerSliderEnabled", GetType(Boolean), GetType(DateRangeSlider), New UIPropertyMetadata(True))
    Public Property IsLowerSliderEnabled() As Boolean
        Get
            Return CBool(GetValue(IsLowerSliderEnabledProperty))
        End Get
        Set(value As Boolean)
            SetValue(IsLowerSliderEnabledProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Lower bound of the time axis. ReCalculateGripPosition and grip drags measure positions as
    ''' fractions of Maximum minus Minimum, and UpperSlider_ValueChanged never lets the lower slider
    ''' go below Minimum.Ticks.
    ''' </summary>
    Public Shared ReadOnly MinimumProperty As DependencyProperty = DependencyProperty.Register("Minimum", GetType(DateTime), GetType(DateRangeSlider), New UIPropertyMetadata(TimeHelper.CurrentDayMinimumTime))
    Public Property Minimum() As DateTime
        Get
            Return CDate(GetValue(MinimumProperty))
        End Get
        Set(value As DateTime)
            SetValue(MinimumProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Value is edited through its StartTime and EndTime setters instead of being replaced, so
    ''' SetValue is not called for those edits, this callback doesn't run, and PropertyChanged is
    ''' raised by hand afterwards.
    ''' </summary>
    Public Shared ReadOnly ValueProperty As DependencyProperty = DependencyProperty.Register("Value", GetType(ITimeDuration), GetType(DateRangeSlider), New UIPropertyMetadata(New TimeDuration(DateTime.Now, New TimeSpan(1, 0, 0)), AddressOf OnValueChanged))
    Public Property Value() As ITimeDuration
        Get
            Return CType(GetValue(ValueProperty), ITimeDuration)
        End Get
        Set(value As ITimeDuration)
            SetValue(ValueProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Value property changed handler.
    ''' </summary>
    ''' <param name="d">DateRangeSlider that changed its Value.</param>
    ''' <param name="e">Event arguments.</param>
    Public Shared Sub OnValueChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)

    End Sub

    Public Shared ReadOnly MaximumProperty As DependencyProperty = DependencyProperty.Register("Maximum", GetType(DateTime), GetType(DateRangeSlider), New UIPropertyMetadata(TimeHelper.CurrentDayMaximumTime, AddressOf OnMaximumChanged))

    ''' <summary>
    ''' Slider values are DateTime tick counts, and a tick is 100 nanoseconds, so 10,000,000 ticks
    ''' is one second; this is the smallest gap kept between the lower and upper sliders.
    ''' </summary>
    Private oneSecond As Long = 10000000
    Public Property Maximum() As DateTime
        Get
            Return CDate(GetValue(MaximumProperty))
        End Get
        Set(value As DateTime)
            SetValue(MaximumProperty, value)
        End Set
    End Property

    Public Shared Sub OnMaximumChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        CType(d, DateRangeSlider).OnMaximumChanged(e)
    End Sub

    Public Sub OnMaximumChanged(e As DependencyPropertyChangedEventArgs)
        ' Only the end follows the new maximum, so the span grows or shrinks; e.g. Value
        ' 10:00–17:00 with Maximum moved from 18:00 to 20:00 becomes 10:00–20:00, then the grip is
        ' redrawn against the new axis.
        If IsUpperValueLockedToMax Then
            Value.EndTime = CDate(e.NewValue)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Value"))
            ReCalculateGripPosition()
        End If
    End Sub

    ''' <summary>
    ''' Defaults to one second; TimeSpan's four arguments are days, hours, minutes and seconds.
    ''' </summary>
    Public Shared ReadOnly SmallChangeProperty As DependencyProperty = DependencyProperty.Register("SmallChange", GetType(TimeSpan), GetType(DateRangeSlider), New UIPropertyMetadata(New TimeSpan(0, 0, 0, 1), AddressOf OnSmallChangePropertyChanged))
    Public Property SmallChange() As TimeSpan
        Get
            Return CType(GetValue(SmallChangeProperty), TimeSpan)
        End Get
        Set(value As TimeSpan)
            SetValue(SmallChangeProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' SmallChangeProperty property changed handler.
    ''' </summary>
    ''' <param name="d">DateRangeSlider that changed its SmallChange.</param>
    ''' <param name="e">Event arguments.</param>
    Protected Shared Sub OnSmallChangePropertyChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        CType(d, DateRangeSlider).OnSmallChangePropertyChanged(e)
    End Sub

    Public Sub OnSmallChangePropertyChanged(e As DependencyPropertyChangedEventArgs)

    End Sub

    ''' <summary>
    ''' Defaults to one minute.
    ''' </summary>
    Public Shared ReadOnly LargeChangeProperty As DependencyProperty = DependencyProperty.Register("LargeChange", GetType(TimeSpan), GetType(DateRangeSlider), New UIPropertyMetadata(New TimeSpan(0, 0, 1, 0), AddressOf OnLargeChangePropertyChanged))
    Public Property LargeChange() As TimeSpan
        Get
            Return CType(GetValue(LargeChangeProperty), TimeSpan)
        End Get
        Set(value As TimeSpan)
            SetValue(LargeChangeProperty, value)
        End Set
    End Property


    ''' <summary>
    ''' LargeChangeProperty property changed handler.
    ''' </summary>
    ''' <param name="d">DateRangeSlider that changed its LargeChange.</param>
    ''' <param name="e">Event arguments.</param>
    Protected Shared Sub OnLargeChangePropertyChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        CType(d, DateRangeSlider).OnLargeChangePropertyChanged(e)
    End Sub

    Public Sub OnLargeChangePropertyChanged(e As DependencyPropertyChangedEventArgs)

    End Sub

    Public Shared ReadOnly IsUpperValueLockedToMaxProperty As DependencyProperty = DependencyProperty.Register("IsUpperValueLockedToMax", GetType(Boolean), GetType(DateRangeSlider), New UIPropertyMetadata(False, AddressOf OnIsUpperValueLockedToMaxChanged))
    Public Property IsUpperValueLockedToMax() As Boolean
        Get
            Return CBool(GetValue(IsUpperValueLockedToMaxProperty))
        End Get
        Set(value As Boolean)
            SetValue(IsUpperValueLockedToMaxProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' IsUpperValueLockedToMaxProperty property changed handler.
    ''' </summary>
    ''' <param name="d">DateRangeSlider that changed its IsUpperValueLockedToMax.</param>
    ''' <param name="e">Event arguments.</param>
    Protected Shared Sub OnIsUpperValueLockedToMaxChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        CType(d, DateRangeSlider).OnIsUpperValueLockedToMaxChanged(e)
    End Sub

    Public Sub OnIsUpperValueLockedToMaxChanged(e As DependencyPropertyChangedEventArgs)
        Dim locked = CBool(e.NewValue)
        ' Setting UpperSlider.Value runs UpperSlider_ValueChanged once the handlers are attached,
        ' which pulls the lower slider back if needed and copies both ends into Value.
        If locked Then
            UpperSlider.Value = UpperSlider.Maximum
            ' Disabling the upper slider also switches LowerSlider_ValueChanged to its branch that
            ' moves only the start time.
            IsUpperSliderEnabled = False
        Else
            IsUpperSliderEnabled = True
        End If
    End Sub

    Public Shared ReadOnly IsLowerValueLockedToMinProperty As DependencyProperty = DependencyProperty.Register("IsLowerValueLockedToMin", GetType(Boolean), GetType(DateRangeSlider), New UIPropertyMetadata(False, AddressOf OnIsLowerValueLockedToMinChanged))
    Public Property IsLowerValueLockedToMin() As Boolean
        Get
            Return CBool(GetValue(IsLowerValueLockedToMinProperty))
        End Get
        Set(value As Boolean)
            SetValue(IsLowerValueLockedToMinProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' IsLowerValueLockedToMinProperty property changed handler.
    ''' </summary>
    ''' <param name="d">DateRangeSlider that changed its IsLowerValueLockedToMin.</param>
    ''' <param name="e">Event arguments.</param>
    Protected Shared Sub OnIsLowerValueLockedToMinChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        CType(d, DateRangeSlider).OnIsLowerValueLockedToMinChanged(e)
    End Sub

    Public Sub OnIsLowerValueLockedToMinChanged(e As DependencyPropertyChangedEventArgs)
        Dim locked = CBool(e.NewValue)
        If locked Then
            ' Pins the lower slider at its own Minimum; once its handler is attached, the new
            ' start is copied into Value.
            LowerSlider.Value = LowerSlider.Minimum
            IsLowerSliderEnabled = False
        Else
            IsLowerSliderEnabled = True
        End If
    End Sub

    ''' <summary>
    ''' Bubbling routed event whose handlers receive the old and new DateTime.
    ''' </summary>
    Public Shared ReadOnly LowerValueChangedEvent As RoutedEvent = EventManager.RegisterRoutedEvent("LowerValueChanged", _
                                                                                            RoutingStrategy.Bubble, _
                                                                                            GetType(RoutedPropertyChangedEventHandler(Of DateTime)), _
                                                                                            GetType(DateRangeSlider))
    ''' <summary>
    ''' The custom event sends VB AddHandler, RemoveHandler and RaiseEvent through the routed event
    ''' system, so ancestors of this control can also listen as the event bubbles.
    ''' </summary>
    Public Custom Event LowerValueChanged As RoutedPropertyChangedEventHandler(Of DateTime)
        AddHandler(ByVal value As RoutedPropertyChangedEventHandler(Of DateTime))
            Me.AddHandler(LowerValueChangedEvent, value)
        End AddHandler
        RemoveHandler(ByVal value As RoutedPropertyChangedEventHandler(Of DateTime))
            Me.RemoveHandler(LowerValueChangedEvent, value)
        End RemoveHandler
        RaiseEvent(sender As Object, e As RoutedEventArgs)
            Me.RaiseEvent(e)
        End RaiseEvent
    End Event

    Public Shared ReadOnly UpperValueChangedEvent As RoutedEvent = EventManager.RegisterRoutedEvent("UpperValueChanged", _
                                                                                                RoutingStrategy.Bubble, _
                                                                                                GetType(RoutedPropertyChangedEventHandler(Of DateTime)), _
                                                                                                GetType(DateRangeSlider))
    Public Custom Event UpperValueChanged As RoutedPropertyChangedEventHandler(Of DateTime)
        AddHandler(ByVal value As RoutedPropertyChangedEventHandler(Of DateTime))
            Me.AddHandler(UpperValueChangedEvent, value)
        End AddHandler
        RemoveHandler(ByVal value As RoutedPropertyChangedEventHandler(Of DateTime))
            Me.RemoveHandler(UpperValueChangedEvent, value)
        End RemoveHandler
        RaiseEvent(sender As Object, e As RoutedEventArgs)
            Me.RaiseEvent(e)
        End RaiseEvent
    End Event

    ''' <summary>
    ''' Slider handlers are attached only here, so slider changes made before loading are not copied
    ''' into Value.
    ''' </summary>
    Protected Sub Slider_Loaded(sender As Object, e As RoutedEventArgs)
        AddHandler LowerSlider.ValueChanged, AddressOf LowerSlider_ValueChanged
        AddHandler UpperSlider.ValueChanged, AddressOf UpperSlider_ValueChanged

        AddHandler Me.SizeChanged, AddressOf DateRangeSlider_SizeChanged

        ReCalculateGripPosition()
    End Sub

    Private Sub LowerSlider_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double))
        ' With the upper slider enabled, moving the lower slider pushes the upper one ahead to
        ' keep at least one second between them; e.g. lower moved to 12:00:00 with upper at
        ' 11:59:30 sets upper to 12:00:01. That assignment re-enters UpperSlider_ValueChanged,
        ' which leaves the lower slider where it is because it is already a second below.
        If IsUpperSliderEnabled Then
            UpperSlider.Value = Math.Max(UpperSlider.Value, LowerSlider.Value + oneSecond)

            Dim upperValue As New DateTime(CLng(UpperSlider.Value))
            Dim lowerValue As New DateTime(CLng(LowerSlider.Value))
            ' The assignment order keeps StartTime no later than EndTime after each step, given
            ' that held before. If the current end is past the new start, the start moves first;
            ' otherwise the end moves first, out to the upper value, which is at least a second
            ' beyond the new start.
            If (Value.EndTime > lowerValue) Then
                Value.StartTime = lowerValue
                Value.EndTime = upperValue
            Else
                Value.EndTime = upperValue
                Value.StartTime = lowerValue
            End If
        Else
            ' With the upper slider disabled the end stays fixed, so a start later than
            ' Value.EndTime is refused by restoring the old slider value. That assignment raises
            ' ValueChanged again, so this handler runs for the restored value before the start is
            ' set here.
            Dim newDate As New DateTime(CLng(e.NewValue))
            If (newDate > Value.EndTime) Then
                LowerSlider.Value = e.OldValue
                Value.StartTime = New DateTime(CLng(LowerSlider.Value))
            Else
                Value.StartTime = newDate
            End If
        End If

        ' StartTime and EndTime were changed in place, so listeners bound to Value are told by
        ' hand, and the grip is redrawn to match.
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Value"))
        ReCalculateGripPosition()
    End Sub

    Private Sub UpperSlider_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double))
        ' Keeps the lower slider at most one second below the upper one and never below
        ' Minimum.Ticks; e.g. upper dragged to 09:00:00 with lower at 09:30:00 gives lower
        ' 08:59:59.
        LowerSlider.Value = Math.Max(Math.Min(UpperSlider.Value - oneSecond, LowerSlider.Value), Minimum.Ticks)

        Dim upperValue As New DateTime(CLng(UpperSlider.Value))
        Dim lowerValue As New DateTime(CLng(LowerSlider.Value))
        ' Same start and end ordering as in LowerSlider_ValueChanged, for the same reason.
        If (Value.EndTime > lowerValue) Then
            Value.StartTime = lowerValue
            Value.EndTime = upperValue
        Else
            Value.EndTime = upperValue
            Value.StartTime = lowerValue
        End If

        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Value"))
        ReCalculateGripPosition()
    End Sub

    ''' <summary>
    ''' Pixel width allowed for each slider thumb. The grip's track is inset by twice this when
    ''' converting drag distance and by one and a half times this when placing the grip.
    ''' </summary>
    Private m_thumbWidth As Double = 10.0

    ''' <summary>
    ''' Drag state: whether the left button went down on the grip, and the last pointer position, so
    ''' each MouseMove applies only the distance since the previous event.
    ''' </summary>
    Private _isMouseDown As Boolean
    Private _prevPositionX, _prevPositionY As Double

    Private Sub Grip_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs)
        _isMouseDown = True
        ' GetPosition(Nothing) measures against the root element rather than the grip, so the
        ' reference point doesn't shift as the grip moves; capturing the mouse keeps MouseMove
        ' arriving after the pointer leaves the grip.
        _prevPositionX = e.GetPosition(Nothing).X
        _prevPositionY = e.GetPosition(Nothing).Y
        Part_Grip.CaptureMouse()
    End Sub

    Private Sub Grip_MouseMove(sender As Object, e As MouseEventArgs)
        If (_isMouseDown) Then
            ' A drag shifts the whole span and keeps its length. Pixel distance is scaled by the
            ' axis length over the track width; e.g. an 08:00–18:00 axis on a control 220 pixels
            ' wide has a 200-pixel track, so a 20-pixel move right shifts 10:00–12:00 by one hour
            ' to 11:00–13:00.
            Dim timeDuration = Value.EndTime - Value.StartTime
            Dim diffX = e.GetPosition(Nothing).X - _prevPositionX
            Dim diffY = e.GetPosition(Nothing).Y - _prevPositionY
            Dim upperValue As New DateTime(CLng(UpperSlider.Value))
            Dim lowerValue As New DateTime(CLng(LowerSlider.Value))
            Dim timeSpanTicks As Double = (Maximum - Minimum).Ticks
            If (Orientation = Windows.Controls.Orientation.Horizontal) Then
                ' A move toward the end clamps the end at Maximum and derives the start from it. A
                ' move toward the start clamps the start at Minimum and derives the end. Rightward
                ' moves are skipped while IsLowerValueLockedToMin is set, and leftward moves while
                ' IsUpperValueLockedToMax is set.
                If (diffX > 0) AndAlso (Value.EndTime < Maximum) AndAlso Not IsLowerValueLockedToMin Then
                    Dim newEndTime As Double
                    ' The tick count is computed as a Double, and CLng rounds it to a whole tick.
                    newEndTime = Value.EndTime.Ticks + (timeSpanTicks * (diffX / (Me.ActualWidth - (m_thumbWidth * 2))))
                    If newEndTime > Maximum.Ticks Then
                        Value.EndTime = Maximum
                    Else
                        Value.EndTime = New DateTime(CLng(newEndTime))
                    End If
                    Value.StartTime = Value.EndTime - timeDuration
                ElseIf (diffX < 0) AndAlso (Value.StartTime > Minimum) AndAlso Not IsUpperValueLockedToMax Then
                    Dim newStartTime As Double
                    newStartTime = Value.StartTime.Ticks + (timeSpanTicks * (diffX / (Me.ActualWidth - (m_thumbWidth * 2))))
                    If newStartTime < Minimum.Ticks Then
                        Value.StartTime = Minimum
                    Else
                        Value.StartTime = New DateTime(CLng(newStartTime))
                    End If
                    Value.EndTime = Value.StartTime + timeDuration
                End If

                ' The reference point advances even when nothing moved, so movement made while
                ' pinned at an edge is discarded rather than accumulated.
                _prevPositionX = e.GetPosition(Nothing).X
            Else
                ' Vertical orientation applies the same rules using Y and ActualHeight; downward
                ' moves push the span toward Maximum.
                If (diffY > 0) AndAlso (Value.EndTime < Maximum) AndAlso Not IsLowerValueLockedToMin Then
                    Dim newEndTime As Double = Value.EndTime.Ticks + (timeSpanTicks * (diffY / (Me.ActualHeight - (m_thumbWidth * 2))))
                    If newEndTime > Maximum.Ticks Then
                        Value.EndTime = Maximum
                    Else
                        Value.EndTime = New DateTime(CLng(newEndTime))
                    End If
                    Value.StartTime = Value.EndTime - timeDuration
                ElseIf (diffY < 0) AndAlso (Value.StartTime > Minimum) AndAlso Not IsUpperValueLockedToMax Then
                    Dim newStartTime As Double = Value.StartTime.Ticks + (timeSpanTicks * (diffY / (Me.ActualHeight - (m_thumbWidth * 2))))
                    If newStartTime < Minimum.Ticks Then
                        Value.StartTime = Minimum
                    Else
                        Value.StartTime = New DateTime(CLng(newStartTime))
                    End If
                    Value.EndTime = Value.StartTime + timeDuration
                End If

                _prevPositionY = e.GetPosition(Nothing).Y
            End If

            ' Listeners bound to Value are notified after every pointer move during a drag.
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Value"))
        End If
    End Sub

    Private Sub Grip_MouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs)
        ' Later MouseMove events are ignored until the next button press on the grip.
        _isMouseDown = False
        ' discontinue mouse capture
        Part_Grip.ReleaseMouseCapture()
    End Sub

    Private Sub DateRangeSlider_SizeChanged(sender As Object, e As SizeChangedEventArgs)
        ReCalculateGripPosition()
    End Sub

    ''' <summary>
    ''' Places the grip over the band between Value's start and end as fractions of the axis. E.g.
    ''' Minimum 08:00, Maximum 18:00 and Value 10:00–12:00 give 0.2 and 0.4. With LowerSlider 215
    ''' pixels wide the track is 200, so the width is 200 × 0.2 + 10 = 50 and the margin is 40,
    ''' placed at 40 + 10 − 1 = 49.
    ''' </summary>
    Private Sub ReCalculateGripPosition()
        If Part_Grip Is Nothing Then
            Return
        End If

        Dim startPoint = CDbl((Value.StartTime.Ticks - Minimum.Ticks)) / CDbl((Maximum.Ticks - Minimum.Ticks))
        Dim endPoint = CDbl((Value.EndTime.Ticks - Minimum.Ticks)) / CDbl((Maximum.Ticks - Minimum.Ticks))
        Dim bandFraction = endPoint - startPoint

        Dim totalSliderSize As Double = Math.Max(LowerSlider.ActualWidth - (m_thumbWidth * 1.5), 1)
        Dim gripWidth = (totalSliderSize * bandFraction) + m_thumbWidth
        Dim gripMargin = (totalSliderSize * startPoint)

        ' Layout is skipped when either figure is negative or NaN, as when Value starts before
        ' Minimum or ends well before it starts.
        If Not ((gripMargin >= 0) AndAlso (gripWidth >= 0)) Then
            Return
        End If

        Part_Grip.Margin = New Thickness(gripMargin + m_thumbWidth - 1, 0, 0, 0)
        Part_Grip.Width = gripWidth
    End Sub

    ''' <summary>
    ''' Raised by hand, with the name "Value", after each in-place change to Value.
    ''' </summary>
    Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged
End Class
