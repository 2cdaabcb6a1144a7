' A WPF control that draws one selected appointment as a block on a day canvas and lets the user
' move or resize it with a separate gripper control. Vertical position maps linearly onto the day,
' so that ParentHeight pixels cover 1440 minutes. The gripper's thumbs only set the
' DesiredStartTime and DesiredEndTime preview values. StartTime and EndTime change only through
' UpdateTimes, and this happens when the gripper raises ChangeDesiredSizeEvent. After a change,
' those times flow two-way into EventItem, and RefreshLayout lays out the slot and the gripper
' again.
Imports System.ComponentModel
Imports System.Math
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Data
Imports Tormevo.Clinic.ViewModel
Imports Tormevo.Framework

''' <summary>
''' Implements IDuration through StartTime and EndTime, which are bound two-way to the matching
''' members of EventItem once the control has loaded.
''' </summary>
Public Class CalendarSelectedAppointmentSlot
    Inherits System.Windows.Controls.Control
    Implements IDuration

    Public Delegate Sub CanceledEventHandler(ByVal CalendarEvent As ICalendarEvent)
    ''' <summary>
    ''' Created in the constructor but not part of this control's template. On Loaded it is added to
    ''' the parent CalendarSelectedTimeSlotsPanel as a sibling, and bindings then keep its position
    ''' and size in line with this slot.
    ''' </summary>
    Public GripperControl As CalendarSelectedTimeSlotGripper

    Public Shared ReadOnly SlotsActivatedProperty As DependencyProperty = DependencyProperty.Register(NameOf(SlotsActivated), GetType(Input.ICommand), GetType(CalendarSelectedAppointmentSlot), New PropertyMetadata(Nothing))
    Public Shared ReadOnly CancelProperty As DependencyProperty = DependencyProperty.Register(NameOf(Cancel), GetType(Input.ICommand), GetType(CalendarSelectedAppointmentSlot), New PropertyMetadata(Nothing))
    ''' <summary>
    ''' DesiredStartTime and DesiredEndTime hold the uncommitted drag preview; RefreshLayout resets
    ''' them to the committed times.
    ''' </summary>
    Public Shared ReadOnly DesiredStartTimeProperty As DependencyProperty = DependencyProperty.Register(NameOf(DesiredStartTime), GetType(DateTime), GetType(CalendarSelectedAppointmentSlot), New PropertyMetadata(Tormevo.ViewModel.TormevoDateAndTimeForView.TormevoDateTime))
    Public Shared ReadOnly DesiredEndTimeProperty As DependencyProperty = DependencyProperty.Register(NameOf(DesiredEndTime), GetType(DateTime), GetType(CalendarSelectedAppointmentSlot), New PropertyMetadata(Now.AddHours(1)))

    Public Shared ReadOnly IsDraggingProperty As DependencyProperty = DependencyProperty.Register(NameOf(IsDragging), GetType(Boolean), GetType(CalendarSelectedAppointmentSlot), New PropertyMetadata(False))
    Public Shared ReadOnly EventItemProperty As DependencyProperty = DependencyProperty.Register(NameOf(EventItem), GetType(ICalendarEvent), GetType(CalendarSelectedAppointmentSlot), New PropertyMetadata(New CalendarEvent))

    ''' <summary>
    ''' StartTime and EndTime affect measure, and each change calls RefreshLayout, so assigning
    ''' either one moves both the slot and the gripper at once.
    ''' </summary>
    Public Shared ReadOnly StartTimeProperty As DependencyProperty = DependencyProperty.Register(NameOf(StartTime), GetType(DateTime), GetType(CalendarSelectedAppointmentSlot), New FrameworkPropertyMetadata(Now, FrameworkPropertyMetadataOptions.AffectsMeasure, New PropertyChangedCallback(AddressOf OnStartTimeChanged)))
    Public Shared ReadOnly EndTimeProperty As DependencyProperty = DependencyProperty.Register(NameOf(EndTime), GetType(DateTime), GetType(CalendarSelectedAppointmentSlot), New FrameworkPropertyMetadata(Now.AddHours(1), FrameworkPropertyMetadataOptions.AffectsMeasure, New PropertyChangedCallback(AddressOf OnEndTimeChanged)))

    Public Shared ReadOnly EventSubTypeProperty As DependencyProperty = DependencyProperty.Register(NameOf(EventSubType), GetType(CalendarEventSubType), GetType(CalendarSelectedAppointmentSlot), New PropertyMetadata(New CalendarEventSubType))
    ''' <summary>
    ''' The default of 1440 gives one pixel per minute of the day; a change resizes the slot through
    ''' SetSize.
    ''' </summary>
    Public Shared ReadOnly ParentHeightProperty As DependencyProperty = DependencyProperty.Register(NameOf(ParentHeight), GetType(Double), GetType(CalendarSelectedAppointmentSlot), New PropertyMetadata(1440.0, New PropertyChangedCallback(AddressOf OnParentHeightChanged)))
    Public Shared ReadOnly ParentWidthProperty As DependencyProperty = DependencyProperty.Register(NameOf(ParentWidth), GetType(Double), GetType(CalendarSelectedAppointmentSlot), New PropertyMetadata(20.0))
    ''' <summary>
    ''' WidthRatio is passed as the converter parameter when Width is bound to ParentWidth on
    ''' Loaded.
    ''' </summary>
    Public Shared ReadOnly WidthRatioProperty As DependencyProperty = DependencyProperty.Register(NameOf(WidthRatio), GetType(Double), GetType(CalendarSelectedAppointmentSlot), New PropertyMetadata(1.0))


    Public Sub New()
        GripperControl = New CalendarSelectedTimeSlotGripper
        AddHandler GripperControl.ChangeDesiredSizeEvent, AddressOf OnChangeDesiredSizeEvent
    End Sub
    Public ReadOnly Property PositionalDesiredStartTime As DateTime
        Get
            ' Reads the gripper's current top edge, so during a drag this follows the gripper
            ' rather than the slot, which stays where it is until the times are committed.
            Return ConvertPositionToDateTime(GripperControl.Top)
        End Get
    End Property
    Public ReadOnly Property PositionalDesiredEndTime As DateTime
        Get
            Return ConvertPositionToDateTime(GripperControl.BottomFromTop)
        End Get
    End Property
    Public Property SlotsActivated As Input.ICommand
        Get
            Return DirectCast(GetValue(SlotsActivatedProperty), Input.ICommand)
        End Get
        Set(value As Input.ICommand)
            SetValue(SlotsActivatedProperty, value)
        End Set
    End Property
    Public Property Cancel As Input.ICommand
        Get
            Return DirectCast(GetValue(CancelProperty), Input.ICommand)
        End Get
        Set(value As Input.ICommand)
            SetValue(CancelProperty, value)
        End Set
    End Property
    Public Property DesiredStartTime As DateTime
        Get
            Return DirectCast(GetValue(DesiredStartTimeProperty), DateTime)
        End Get
        Set(value As DateTime)
            SetValue(DesiredStartTimeProperty, value)
        End Set
    End Property
    Public Property DesiredEndTime As DateTime
        Get
            Return DirectCast(GetValue(DesiredEndTimeProperty), DateTime)
        End Get
        Set(value As DateTime)
            SetValue(DesiredEndTimeProperty, value)
        End Set
    End Property
    Public Property IsDragging As Boolean
        Get
            Return DirectCast(GetValue(IsDraggingProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(IsDraggingProperty, value)
        End Set
    End Property

    Public Property EventItem As ICalendarEvent
        Get
            Return DirectCast(GetValue(EventItemProperty), ICalendarEvent)
        End Get
        Set(value As ICalendarEvent)
            SetValue(EventItemProperty, value)
        End Set
    End Property
    Public Property StartTime As DateTime Implements IDuration.StartTime
        Get
            Return DirectCast(GetValue(StartTimeProperty), DateTime)
        End Get
        Set(value As DateTime)
            SetValue(StartTimeProperty, value)
        End Set
    End Property
    Public Property EndTime As DateTime Implements IDuration.EndTime
        Get
            Return DirectCast(GetValue(EndTimeProperty), DateTime)
        End Get
        Set(value As DateTime)
            SetValue(EndTimeProperty, value)
        End Set
    End Property
    Public Property EventSubType As CalendarEventSubType
        Get
            Return DirectCast(GetValue(EventSubTypeProperty), CalendarEventSubType)
        End Get
        Set(value As CalendarEventSubType)
            SetValue(EventSubTypeProperty, value)
        End Set
    End Property

    Public Property ParentHeight As Double
        Get
            Return DirectCast(GetValue(ParentHeightProperty), Double)
        End Get
        Set(value As Double)
            SetValue(ParentHeightProperty, value)
        End Set
    End Property

    Public Property ParentWidth As Double
        Get
            Return DirectCast(GetValue(ParentWidthProperty), Double)
        End Get
        Set(value As Double)
            SetValue(ParentWidthProperty, value)
        End Set
    End Property

    Public Property WidthRatio As Double
        Get
            Return DirectCast(GetValue(WidthRatioProperty), Double)
        End Get
        Set(value As Double)
            SetValue(WidthRatioProperty, value)
        End Set
    End Property
    ''' <summary>
    ''' Raised with the current EventItem when the template's cancel button is clicked.
    ''' </summary>
    Public Event Canceled As CanceledEventHandler

    ''' <summary>
    ''' These shared callbacks forward to the overridable instance methods below, so subclasses can
    ''' change how a property change is handled.
    ''' </summary>
    Public Shared Sub OnStartTimeChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        CType(d, CalendarSelectedAppointmentSlot).OnStartTimeChanged(e)
    End Sub
    Public Shared Sub OnEndTimeChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        CType(d, CalendarSelectedAppointmentSlot).OnEndTimeChanged(e)
    End Sub
    Public Shared Sub OnParentHeightChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        CType(d, CalendarSelectedAppointmentSlot).OnParentHeightChanged(e)
    End Sub

    Protected Sub OnCancelClicked(ByVal Sender As Object, ByVal e As RoutedEventArgs)
        RaiseEvent Canceled(EventItem)
    End Sub

    ''' <summary>The template's cancel button (PART_CancelButton) raises Canceled.</summary>
    Public Overrides Sub OnApplyTemplate()
        MyBase.OnApplyTemplate()
        Dim cancelButton = TryCast(GetTemplateChild("PART_CancelButton"), ButtonBase)
        If cancelButton IsNot Nothing Then AddHandler cancelButton.Click, AddressOf OnCancelClicked
    End Sub

    Public Overridable Sub OnParentHeightChanged(e As DependencyPropertyChangedEventArgs)
        SetSize()
    End Sub
    Public Overridable Sub OnStartTimeChanged(e As DependencyPropertyChangedEventArgs)
        RefreshLayout()
    End Sub
    Public Overridable Sub OnEndTimeChanged(e As DependencyPropertyChangedEventArgs)
        RefreshLayout()
    End Sub

    ''' <summary>
    ''' Subscribed on Loaded to EventItem.PropertyChanged; any property change on the item rebuilds
    ''' the three time and subtype bindings.
    ''' </summary>
    Public Sub OnEventItemChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)
        RefreshEventItemBindings()
    End Sub
    ''' <summary>
    ''' Commits the current drag preview: the desired times go through UpdateTimes, which validates
    ''' them, may snap them to an available slot, and then lays everything out again.
    ''' </summary>
    Public Sub OnChangeDesiredSizeEvent(ByVal Sender As Object, ByVal e As CalendarSelectionEventing.ChangeDesiredSizeArgs)

        UpdateTimes(DesiredStartTime, DesiredEndTime)
    End Sub

    ''' <summary>
    ''' Handles DragDelta from all three gripper thumbs and tells them apart by thumb name. Each
    ''' case writes only the Desired times, and every result is snapped down to
    ''' EventSubType.IncreamentalDuration.
    ''' </summary>
    Protected Sub OnDragDelta(Sender As Object, e As DragDeltaEventArgs)
        Dim thumb As Thumb = TryCast(Sender, Thumb)
        If thumb Is Nothing Then Exit Sub
        Dim DayAtMidnight = StartTime.DayAtMidnight

        Select Case thumb.Name
            Case "GripperTop"
                ' The top thumb keeps EndTime fixed and clamps the new start to between EndTime
                ' minus MaximumTime and EndTime minus MinimumTime. With an end of 720 minutes,
                ' MaximumTime 120 and MinimumTime 30, a calculated start of 570 becomes Max(570,
                ' 600) = 600, and Min(600, 690) = 600, so the start is 10:00.
                DesiredStartTime = (DayAtMidnight.AddMinutes(Min(Max(GetCalculatedDesiredStartTime.TotalMinutes, EndTime.TotalMinutes - EventSubType.MaximumTime), EndTime.TotalMinutes - EventSubType.MinimumTime)))
            Case "GripperBottom"
                DesiredEndTime = (GetCalculatedDesiredEndTime())
            Case "GripperDrag"
                ' Moving the whole block keeps the committed length. The length is stored as an
                ' Integer, so the double difference is rounded to whole minutes before it is added
                ' back to the new start.
                Dim _Duration As Integer = (EndTime.TotalMinutes - StartTime.TotalMinutes)
                DesiredStartTime = GetCalculatedDesiredStartTime()
                DesiredEndTime = DesiredStartTime.AddMinutes(_Duration)
        End Select
    End Sub

    Private Sub CalendarSelectedAppointmentSlot_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' Width follows ParentWidth through ConvertAsRatio, scaled by WidthRatio, and the binding
        ' is one-way.
        UIExtentionMethods.AddBindingDP(Me, Me, ParentWidthProperty, WidthProperty, UpdateSourceTrigger.Default, New ConvertAsRatio, WidthRatio, Data.BindingMode.OneWay, Nothing)

        ' Places the gripper above sibling elements in the panel so its thumbs receive mouse
        ' input.
        GripperControl.SetValue(Panel.ZIndexProperty, 98)

        RefreshEventItemBindings()
        AddHandler EventItem.PropertyChanged, AddressOf OnEventItemChanged
        ' The gripper goes into the visual parent panel's Children, so this control must sit
        ' inside a CalendarSelectedTimeSlotsPanel by the time it loads.
        UIExtentionMethods.GetVisualParent(Of CalendarSelectedTimeSlotsPanel)(Me).Children.Add(GripperControl)
        SetGripperBindings()

        ' Thumb handlers are attached only after the gripper itself has loaded, when its
        ' GripperTop, GripperBottom and GripperDrag members are reached.
        AddHandler GripperControl.Loaded, AddressOf OnGripperControlLoaded
        ' The gripper's IsDragging is mirrored one-way into this control's IsDragging.
        UIExtentionMethods.AddBindingDP(Me, GripperControl, CalendarSelectedTimeSlotGripper.IsDraggingProperty, IsDraggingProperty, UpdateSourceTrigger.Default, Nothing, Nothing, Data.BindingMode.OneWay, Nothing)

        GripperControl.ResetLayout()
        RefreshLayout()
    End Sub
    Protected Sub OnGripperControlLoaded(sender As Object, e As RoutedEventArgs)
        AddGripperEventHandlers()
    End Sub
    Private Sub CalendarSelectedAppointmentSlot_MouseDoubleClick(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseDoubleClick

        ' A double-click passes EventItem to the SlotsActivated command.
        Me.SlotsActivated.Execute(EventItem)

    End Sub

    ''' <summary>
    ''' Binds StartTime, EndTime and EventSubType to the same-named members of whatever EventItem
    ''' currently holds. Because the bindings are two-way with PropertyChanged triggers, every
    ''' assignment in UpdateTimes is written straight back to the item.
    ''' </summary>
    Public Sub RefreshEventItemBindings()
        UIExtentionMethods.AddBinding(Me, Me, "EventItem.StartTime", StartTimeProperty, UpdateSourceTrigger.PropertyChanged, Nothing, Nothing, Data.BindingMode.TwoWay)
        UIExtentionMethods.AddBinding(Me, Me, "EventItem.EndTime", EndTimeProperty, UpdateSourceTrigger.PropertyChanged, Nothing, Nothing, Data.BindingMode.TwoWay)
        UIExtentionMethods.AddBinding(Me, Me, "EventItem.EventSubType", EventSubTypeProperty, UpdateSourceTrigger.PropertyChanged, Nothing, Nothing, Data.BindingMode.TwoWay)
    End Sub

    ''' <summary>
    ''' The gripper takes this slot's Canvas.Top, ActualHeight, Width, parent size and
    ''' SlotsActivated command through bindings, so it stays over the slot after each commit.
    ''' </summary>
    Public Sub SetGripperBindings()

        UIExtentionMethods.AddBindingDP(GripperControl, Me, Canvas.TopProperty, CalendarSelectedTimeSlotGripper.CurrentTopPositionProperty, UpdateSourceTrigger.PropertyChanged, Nothing, Nothing, Data.BindingMode.OneWay, Nothing)
        UIExtentionMethods.AddBindingDP(GripperControl, Me, FrameworkElement.ActualHeightProperty, CalendarSelectedTimeSlotGripper.CurrentHeightProperty, UpdateSourceTrigger.PropertyChanged, Nothing, Nothing, Data.BindingMode.OneWay, Nothing)
        UIExtentionMethods.AddBindingDP(GripperControl, Me, FrameworkElement.WidthProperty, FrameworkElement.WidthProperty, UpdateSourceTrigger.PropertyChanged, Nothing, Nothing, Data.BindingMode.OneWay, Nothing)
        UIExtentionMethods.AddBindingDP(GripperControl, Me, ParentHeightProperty, CalendarSelectedTimeSlotGripper.ParentHeightProperty, UpdateSourceTrigger.PropertyChanged, Nothing, Nothing, Data.BindingMode.OneWay, Nothing)
        UIExtentionMethods.AddBindingDP(GripperControl, Me, ParentWidthProperty, CalendarSelectedTimeSlotGripper.ParentWidthProperty, UpdateSourceTrigger.PropertyChanged, Nothing, Nothing, Data.BindingMode.OneWay, Nothing)
        UIExtentionMethods.AddBindingDP(GripperControl, Me, SlotsActivatedProperty, CalendarSelectedTimeSlotGripper.GripperActivatedProperty, UpdateSourceTrigger.Default, Nothing, Nothing, Data.BindingMode.Default, Nothing)
        GripperControl.ResetLayout()
    End Sub
    Public Sub AddGripperEventHandlers()
        AddHandler GripperControl.GripperTop.DragDelta, AddressOf OnDragDelta
        AddHandler GripperControl.GripperBottom.DragDelta, AddressOf OnDragDelta
        AddHandler GripperControl.GripperDrag.DragDelta, AddressOf OnDragDelta

    End Sub
    ''' <summary>
    ''' SetSize positions the slot first. The gripper then gets the same top and height from the
    ''' same formula. Finally the Desired times are reset to the committed times, which drops any
    ''' preview left over from a drag.
    ''' </summary>
    Public Sub RefreshLayout()
        SetSize()
        Dim _StartTimePosition As Double = ConvertTimeToCanvasPosition(StartTime)
        Dim _EndTimePosition As Double = ConvertTimeToCanvasPosition(EndTime)
        Dim _Height As Double = _EndTimePosition - _StartTimePosition
        GripperControl.SetValue(Canvas.TopProperty, _StartTimePosition)
        ' The height never drops below MinimumTime expressed in pixels. For example, MinimumTime
        ' 30 with ParentHeight 720 gives 30 * 720 / 1440 = 15 pixels.
        GripperControl.Height = Max(_Height, EventSubType.MinimumTime * ParentHeight / 1440)

        DesiredStartTime = StartTime
        DesiredEndTime = EndTime

    End Sub
    ''' <summary>
    ''' Uses only the time of day, so the date part is ignored. With ParentHeight 1440, 09:30 (570
    ''' minutes) maps to 570 pixels; with ParentHeight 720 it maps to 285.
    ''' </summary>
    Function ConvertTimeToCanvasPosition(ByVal value As DateTime) As Double

        Return ParentHeight * (value.TimeOfDay.TotalMinutes) / (24 * 60)
    End Function
    Sub SetSize()
        Dim _SlotStartTimeCanvasPosition As Double = ConvertTimeToCanvasPosition(StartTime)
        Dim _SlotEndTimeCanvasPosition As Double = ConvertTimeToCanvasPosition(EndTime)
        Dim _SlotHeight As Double = _SlotEndTimeCanvasPosition - _SlotStartTimeCanvasPosition
        SetValue(Canvas.TopProperty, _SlotStartTimeCanvasPosition)
        Height = Max(_SlotHeight, EventSubType.MinimumTime * ParentHeight / 1440)
    End Sub
    Sub SetWidth()
    End Sub
    ''' <summary>
    ''' Copies the gripper's raw pixel position into the Desired times without snapping to the
    ''' increment or applying the minimum and maximum limits.
    ''' </summary>
    Public Sub SetDesiredTimesFromDrag()

        DesiredStartTime = PositionalDesiredStartTime()
        DesiredEndTime = PositionalDesiredEndTime()

    End Sub

    ''' <summary>
    ''' Returns True when the requested range passes validation and is applied as given, or when no
    ''' available slot is found and the layout is simply reset. It returns False when the range was
    ''' rejected or adjusted. Every path ends in RefreshLayout.
    ''' </summary>
    Public Function UpdateTimes(ByVal NewStartTime As DateTime, ByVal NewEndTime As DateTime) As Boolean
        ' IF we're asked to set an invalid time, then look to see where the edges are.
        ' IF this is an endtime thing, then if the start time is wrong then keep the start time fixed.  And the oposite.

        If Not ValidateTimeSlot(NewStartTime, NewEndTime) Then

            ' Only the first available slot, after sorting by start and then end, is used to pull
            ' the requested range back inside its bounds.
            Dim _SlotsInRange = GetTimeSlotsInRange(NewStartTime, NewEndTime)

            Dim slots = From Items In _SlotsInRange Select New With {.StartTime = Items.StartTime, .EndTime = Items.EndTime} Order By (StartTime), EndTime
            If slots.Count = 0 Then
                RefreshLayout() ' reset the slot gripper back to the last known state.
                Return True
            End If

            ' Something like the earliest start time as they're already sorted
            Dim StartOK As Boolean = False
            Dim AdjustedStartTime As Date
            Dim AdjustedEndTime As Date

            ' AdjustedStartTime is set, and StartOK marked, only when that slot starts after the
            ' requested start; otherwise the variable keeps its default Date value.
            If slots(0).StartTime > NewStartTime Then
                AdjustedStartTime = slots(0).StartTime
                StartOK = True
            End If
            If slots(0).EndTime < NewEndTime Then AdjustedEndTime = slots(0).EndTime
            ' if there's no valid adjustedendtime or adjustedstarttime then return the slot to its previious settings because we've moved somewhere its invalid.
            If AdjustedEndTime < slots(0).StartTime Then
                RefreshLayout()
                Return False
            End If

            ' The order of these assignments matters, because each one immediately triggers
            ' RefreshLayout and a write back to EventItem.
            If AdjustedStartTime = EndTime Then
                StartTime = AdjustedStartTime.AddMinutes(1)
                EndTime = AdjustedEndTime
                StartTime = StartTime.AddMinutes(1)
            ElseIf AdjustedStartTime > EndTime Then
                EndTime = AdjustedEndTime
                StartTime = AdjustedStartTime
            Else
                If StartOK Then
                    StartTime = AdjustedStartTime
                    EndTime = AdjustedEndTime
                End If
            End If
            RefreshLayout()
            ' Maybe trying to select a bad time
            Return False
        End If

        ' When the new start equals the current end, the start is set and then moved one minute
        ' later after the end is set, so the committed range never begins exactly at the old end.
        If NewStartTime = EndTime Then
            StartTime = NewStartTime
            EndTime = NewEndTime
            StartTime = StartTime.AddMinutes(1)
        ElseIf NewStartTime > EndTime Then
            EndTime = NewEndTime
            StartTime = NewStartTime
        Else
            StartTime = NewStartTime
            EndTime = NewEndTime
        End If
        RefreshLayout()
        Return True
    End Function

    ''' <summary>
    ''' Defers to the parent CalendarSelectedTimeSlotsPanel once the control has a logical parent;
    ''' before that, every range is accepted.
    ''' </summary>
    Public Function ValidateTimeSlot(ByVal NewStartTime As DateTime, ByVal NewEndTime As DateTime) As Boolean
        If Parent IsNot Nothing Then
            Return UIExtentionMethods.GetLogicalParent(Of CalendarSelectedTimeSlotsPanel)(Me).ValidateTimeSlot(NewStartTime, NewEndTime)
        End If
        Return True
    End Function

    Public Function GetTimeSlotsInRange(ByVal NewStartTime As DateTime, ByVal NewEndTime As DateTime) As IEnumerable(Of TimeSlot)
        ' Only slot types marked available are considered. Besides the requested range, the filter
        ' also compares against this control's committed StartTime and EndTime.
        Return From _Slot In UIExtentionMethods.GetLogicalParent(Of CalendarSelectedTimeSlotsPanel)(Me).TimeSlots Where _Slot.SlotType.IsAvailable Where _Slot.StartTime >= NewStartTime AndAlso _Slot.EndTime <= StartTime OrElse _Slot.StartTime <= EndTime AndAlso _Slot.EndTime >= EndTime
    End Function

    Public Function ConvertPositionToDateTime(ByVal position As Double) As DateTime
        ' A non-positive ParentHeight returns the day base without adding any offset, which avoids
        ' dividing by zero.
        If ParentHeight <= 0 Then Return StartTime.AddMinutes(-StartTime.TotalMinutes)
        ' This is the inverse of ConvertTimeToCanvasPosition and is applied on the day of
        ' StartTime. With ParentHeight 720, position 285 gives 285 * 1440 / 720 = 570 minutes,
        ' which is 09:30.
        Return StartTime.AddMinutes(-StartTime.TotalMinutes()).Add(TimeSpan.FromMinutes(position * 60 * 24 / ParentHeight))
    End Function

    Public Function GetCalculatedDesiredStartTime() As DateTime

        ' Snaps the gripper's top down to the increment and never below the start of the day. A
        ' positional 577 minutes with an increment of 15 gives Floor(38.47) * 15 = 570, so the
        ' start is 09:30.
        Return StartTime.AddMinutes(-StartTime.TotalMinutes).AddMinutes(Max(Math.Floor(Me.PositionalDesiredStartTime().TotalMinutes / EventSubType.IncreamentalDuration) * EventSubType.IncreamentalDuration, 0))

    End Function

    Public Function GetCalculatedDesiredEndTime() As DateTime

        Dim _SlotStartTime = Me.GetCalculatedDesiredStartTime
        ' The snapped end is limited above by start plus MaximumTime and below by start plus
        ' MinimumTime. With a start of 570, MaximumTime 120, MinimumTime 30 and a positional end
        ' of 712, the end snaps to 705. Min(690, 705) = 690 and Max(690, 600) = 690, so the end is
        ' 11:30.
        Return StartTime.AddMinutes(-StartTime.TotalMinutes).AddMinutes(Max(Min(_SlotStartTime.TotalMinutes + EventSubType.MaximumTime, Math.Floor(Me.PositionalDesiredEndTime().TotalMinutes / EventSubType.IncreamentalDuration) * EventSubType.IncreamentalDuration), _SlotStartTime.TotalMinutes + EventSubType.MinimumTime))

    End Function

End Class
