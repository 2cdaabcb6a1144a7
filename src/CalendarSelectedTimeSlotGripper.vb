' A templated WPF control draws a selected time slot on a Canvas and lets the user resize it with
' top and bottom thumbs or move it with a middle thumb. OnApplyTemplate finds the four template
' parts and sends every thumb's drag and double-click events to shared handlers, which tell the
' thumbs apart by Name. Position is kept in the Canvas.Top attached property and size in Height;
' assigning DesiredLocation or DesiredOffset runs change callbacks that clamp the slot inside
' 0..ParentHeight. CurrentTopPosition and CurrentHeight are the baseline that ResetLayout (run on
' Loaded) and the drag offsets start from, and a change of ParentHeight rescales the slot. When a
' drag ends, ChangeDesiredSizeEvent reports the edges, and ChangeDesiredSizeArgs turns them into
' times of day on a 1440-minute scale.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports Tormevo.Clinic.View.CalendarSelectionEventing

''' <summary>
''' The template must contain all four named parts, or OnApplyTemplate throws; the drag handlers
''' also match on these exact thumb names.
''' </summary>
<TemplatePart(Name:="GripperTop", Type:=GetType(Thumb)),
 TemplatePart(Name:="GripperBottom", Type:=GetType(Thumb)),
 TemplatePart(Name:="GripperDrag", Type:=GetType(Thumb)),
 TemplatePart(Name:="DraggableRectangle", Type:=GetType(Border))>
Public Class CalendarSelectedTimeSlotGripper
    Inherits Control

    ''' <summary>
    ''' The four part properties are filled by OnApplyTemplate and are Nothing until it runs.
    ''' </summary>
    Public Property GripperTop As Thumb

    Public Property GripperBottom As Thumb

    Public Property GripperDrag As Thumb

    Public Property DraggableRectangle As Border

    ''' <summary>
    ''' Every position change in this class ends up in Canvas.Top on the control itself. While it is
    ''' unset, Canvas.Top is NaN, so Top and BottomFromTop are NaN until a layout is applied.
    ''' </summary>
    Public Property Top As Double
        Get
            Return GetValue(Canvas.TopProperty)
        End Get
        Set(value As Double)
            SetValue(Canvas.TopProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' This uses ActualHeight, which WPF updates only after a layout pass, so it can lag behind a
    ''' Height that was just assigned.
    ''' </summary>
    Public ReadOnly Property BottomFromTop As Double
        Get
            Return Top + ActualHeight
        End Get
    End Property

    ''' <summary>
    ''' This is built from the Current* baseline values, not the on-screen edge; the top gripper
    ''' anchors the bottom edge here.
    ''' </summary>
    Public ReadOnly Property CurrentBottomFromTop As Double
        Get
            Return CurrentTopPosition + CurrentHeight
        End Get
    End Property

    Public Property Cancel As ICommand
        Get
            Return GetValue(CancelProperty)
        End Get
        Set(value As ICommand)
            MyBase.SetValue(CancelProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CancelProperty As DependencyProperty = DependencyProperty.Register("Cancel", GetType(ICommand), GetType(CalendarSelectedTimeSlotGripper), New PropertyMetadata(New RoutedCommand))

    Public Property CancelParameter As Object
        Get
            Return MyBase.GetValue(CancelParameterProperty)
        End Get
        Set(value As Object)
            MyBase.SetValue(CancelParameterProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CancelParameterProperty As DependencyProperty = DependencyProperty.Register("CancelParameter", GetType(Object), GetType(CalendarSelectedTimeSlotGripper))

    Public Property IsValidSlot As Boolean
        Get
            Return MyBase.GetValue(IsValidSlotProperty)
        End Get
        Set(value As Boolean)
            MyBase.SetValue(IsValidSlotProperty, value)
        End Set
    End Property

    Public Shared ReadOnly IsValidSlotProperty As DependencyProperty = DependencyProperty.Register("IsValidSlot", GetType(Boolean), GetType(CalendarSelectedTimeSlotGripper), New PropertyMetadata(True))

    Public Property IsDragging As Boolean
        Get
            Return MyBase.GetValue(IsDraggingProperty)
        End Get
        Set(value As Boolean)
            MyBase.SetValue(IsDraggingProperty, value)
        End Set
    End Property

    Public Shared ReadOnly IsDraggingProperty As DependencyProperty = DependencyProperty.Register("IsDragging", GetType(Boolean), GetType(CalendarSelectedTimeSlotGripper), New PropertyMetadata(False))

    Public Property DesiredLocation As CanvasLocation
        Get
            Return MyBase.GetValue(DesiredLocationProperty)
        End Get
        Set(value As CanvasLocation)
            SetValue(DesiredLocationProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' ActiveGripper is set from the thumb's name when a drag starts and goes back to None when it
    ''' ends.
    ''' </summary>
    Public Enum ActiveGrippers
        None
        Top
        Bottom
        Right
        Left
        Drag
    End Enum

    ''' <summary>
    ''' The callback fires only when a different CanvasLocation reference is assigned, because
    ''' CanvasLocation does not override Equals; each caller here therefore builds a new instance.
    ''' </summary>
    Public Shared ReadOnly DesiredLocationProperty As DependencyProperty = DependencyProperty.Register("DesiredLocation", GetType(CanvasLocation), GetType(CalendarSelectedTimeSlotGripper), New PropertyMetadata(New CanvasLocation With {.Bottom = 1, .Top = 0}, AddressOf OnDesiredLocationChanged))

    Public Property GripperHeight As Double
        Get
            Return GetValue(GripperHeightProperty)
        End Get
        Set(value As Double)
            SetValue(GripperHeightProperty, value)
        End Set
    End Property

    Public Shared ReadOnly GripperHeightProperty As DependencyProperty = DependencyProperty.Register("GripperHeight", GetType(Double), GetType(CalendarSelectedTimeSlotGripper), New PropertyMetadata(CDbl(2)))

    Public Property ActiveGripper As ActiveGrippers
        Get
            Return GetValue(ActiveGripperProperty)
        End Get
        Set(value As ActiveGrippers)
            SetValue(ActiveGripperProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ActiveGripperProperty As DependencyProperty = DependencyProperty.Register("ActiveGripper", GetType(ActiveGrippers), GetType(CalendarSelectedTimeSlotGripper), New PropertyMetadata(ActiveGrippers.None))

    Public Property CurrentTopPosition As Double
        Get
            Return GetValue(CurrentTopPositionProperty)
        End Get
        Set(value As Double)
            SetValue(CurrentTopPositionProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' CurrentTopPosition and CurrentHeight are the baseline that ResetLayout rebuilds from and
    ''' that DesiredOffset is measured against.
    ''' </summary>
    Public Shared ReadOnly CurrentTopPositionProperty As DependencyProperty = DependencyProperty.Register("CurrentTopPosition", GetType(Double), GetType(CalendarSelectedTimeSlotGripper), New PropertyMetadata(4.0))

    Public Property CurrentHeight As Double
        Get
            Return GetValue(CurrentHeightProperty)
        End Get
        Set(value As Double)
            SetValue(CurrentHeightProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CurrentHeightProperty As DependencyProperty = DependencyProperty.Register("CurrentHeight", GetType(Double), GetType(CalendarSelectedTimeSlotGripper), New PropertyMetadata(CDbl(4)))

    Public Property DesiredOffset As Double
        Get
            Return GetValue(DesiredOffsetProperty)
        End Get
        Set(value As Double)
            SetValue(DesiredOffsetProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' DesiredOffset is a distance from CurrentTopPosition, not from the current Canvas.Top; the
    ''' drag thumb adds each delta to it.
    ''' </summary>
    Public Shared ReadOnly DesiredOffsetProperty As DependencyProperty = DependencyProperty.Register("DesiredOffset", GetType(Double), GetType(CalendarSelectedTimeSlotGripper), New PropertyMetadata(CDbl(0), AddressOf OnDesiredOffsetChanged))

    Public Property ParentHeight As Double
        Get
            Return GetValue(ParentHeightProperty)
        End Get
        Set(value As Double)
            SetValue(ParentHeightProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' With the default of 1440, one layout unit equals one minute in ChangeDesiredSizeArgs.
    ''' </summary>
    Public Shared ReadOnly ParentHeightProperty As DependencyProperty = DependencyProperty.Register("ParentHeight", GetType(Double), GetType(CalendarSelectedTimeSlotGripper), New PropertyMetadata(CDbl(1440), AddressOf OnParentHeightChanged))

    Public Property ParentWidth As Double
        Get
            Return MyBase.GetValue(ParentWidthProperty)
        End Get
        Set(value As Double)
            MyBase.SetValue(ParentWidthProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ParentWidthProperty As DependencyProperty = DependencyProperty.Register("ParentWidth", GetType(Double), GetType(CalendarSelectedTimeSlotGripper), New PropertyMetadata(CDbl(20)))

    Public Property GripperActivated As ICommand
        Get
            Return MyBase.GetValue(GripperActivatedProperty)
        End Get
        Set(value As ICommand)
            MyBase.SetValue(GripperActivatedProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' The default RoutedCommand in the metadata is a single instance, shared by every gripper that
    ''' does not set its own command.
    ''' </summary>
    Public Shared ReadOnly GripperActivatedProperty As DependencyProperty = DependencyProperty.Register("GripperActivated", GetType(ICommand), GetType(CalendarSelectedTimeSlotGripper), New PropertyMetadata(New RoutedCommand))

    Public Class CanvasLocation
        Public Property Top As Double
        Public Property Bottom As Double
        ''' <summary>
        ''' The height is floored at 1. Top 10 with Bottom 10 gives 1, and a Bottom above the Top
        ''' also gives 1.
        ''' </summary>
        Public ReadOnly Property Height As Double
            Get
                Return Math.Max((Bottom - Top), 1)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Each shared callback casts the sender and forwards to an Overridable instance method, so a
    ''' subclass can change the behaviour.
    ''' </summary>
    Public Shared Sub OnParentHeightChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        DirectCast(d, CalendarSelectedTimeSlotGripper).OnParentHeightChanged(e)
    End Sub

    Public Shared Sub OnDesiredLocationChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        DirectCast(d, CalendarSelectedTimeSlotGripper).OnDesiredLocationChanged(e)
    End Sub

    Public Shared Sub OnDesiredOffsetChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        DirectCast(d, CalendarSelectedTimeSlotGripper).OnDesiredOffsetChanged(e)
    End Sub

    ''' <summary>
    ''' On load, the bound Current* values are run through the DesiredLocation clamp before the slot
    ''' is first shown.
    ''' </summary>
    Private Sub CalendarSelectedTimeSlotGripper_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ResetLayout()
    End Sub

    Public Overridable Sub OnParentHeightChanged(e As DependencyPropertyChangedEventArgs)
        If e.OldValue Is Nothing OrElse e.NewValue Is Nothing Then Exit Sub
        Dim OldValue As Double = e.OldValue
        Dim NewValue As Double = e.NewValue
        ' This scales the slot with the day's height. Going from 1440 to 720 gives a ratio of 0.5,
        ' so a slot at 600–660 moves to 300–330. An OldValue of 0 gives no scale, so the slot is
        ' rebuilt from the Current* properties instead.
        If OldValue <= 0 Then
            ResetLayout()
            Exit Sub
        End If
        Dim Ratio As Double = NewValue / OldValue
        ' Assigning a new CanvasLocation sends the scaled edges through OnDesiredLocationChanged,
        ' which clamps them to the new ParentHeight. The scaling starts from the live Canvas.Top
        ' and ActualHeight.
        DesiredLocation = New CanvasLocation With {.Top = Top * Ratio, .Bottom = BottomFromTop * Ratio}
    End Sub

    Public Overridable Sub OnDesiredLocationChanged(e As DependencyPropertyChangedEventArgs)
        Dim NewValue As CanvasLocation = e.NewValue
        If NewValue Is Nothing Then Exit Sub
        ' Top is kept in the range 0 to max(ParentHeight, MinHeight) - MinHeight. With
        ' ParentHeight 1440 and MinHeight 15, a request of Top 1435 and Bottom 1450 becomes Top
        ' 1425 and Bottom 1440, a height of 15.
        NewValue.Top = Math.Min(Math.Max(NewValue.Top, 0), Math.Max(ParentHeight, MinHeight) - MinHeight)
        ' Bottom is raised to at least Top + MinHeight and then capped at max(ParentHeight,
        ' MinHeight), so the slot keeps at least MinHeight and can reach the day's end.
        NewValue.Bottom = Math.Min(Math.Max(NewValue.Bottom, NewValue.Top + MinHeight), Math.Max(ParentHeight, MinHeight))
        ' NewValue is the instance stored in the property, so these in-place clamps are also what
        ' DesiredLocation returns afterwards.
        SetValue(Canvas.TopProperty, NewValue.Top)
        Height = NewValue.Height
    End Sub

    Public Overridable Sub OnDesiredOffsetChanged(e As DependencyPropertyChangedEventArgs)
        Dim NewValue As Double = e.NewValue
        ' For example, CurrentTopPosition 300, offset 50, ParentHeight 1440 and Height 60 give a
        ' Top of 350, while an offset of -400 clamps to 0. The upper limit is applied last, so it
        ' wins when Height is greater than ParentHeight.
        SetValue(Canvas.TopProperty, Math.Min(Math.Max(CurrentTopPosition + DesiredOffset, 0), ParentHeight - Height))
    End Sub

    ''' <summary>
    ''' Raised only from OnDragComplete, once per finished drag of any thumb.
    ''' </summary>
    Public Event ChangeDesiredSizeEvent(Sender As Object, e As ChangeDesiredSizeArgs)

    ''' <summary>
    ''' Any thumb sets IsDragging. A thumb whose name matches none of the cases leaves ActiveGripper
    ''' unchanged.
    ''' </summary>
    Protected Sub OnDragStarted(Sender As Object, e As Primitives.DragStartedEventArgs)
        Dim Thumb = TryCast(Sender, Thumb)
        If Thumb IsNot Nothing Then
            IsDragging = True
            Select Case Thumb.Name
                Case "GripperTop"
                    ActiveGripper = ActiveGrippers.Top
                Case "GripperBottom"
                    ActiveGripper = ActiveGrippers.Bottom
                Case "GripperDrag"
                    ActiveGripper = ActiveGrippers.Drag
            End Select
        End If
    End Sub

    Protected Sub OnDragComplete(Sender As Object, e As Primitives.DragCompletedEventArgs)
        ' The event is raised before the state is reset, so handlers still see IsDragging True and
        ' the gripper that was used.
        RaiseEvent ChangeDesiredSizeEvent(Me, New ChangeDesiredSizeArgs With {.Top = Top, .Bottom = BottomFromTop, .ParentHeight = ParentHeight})
        ActiveGripper = ActiveGrippers.None
        IsDragging = False
    End Sub

    ''' <summary>
    ''' The top gripper's change is negated, so moving the mouse up passes a positive Distance.
    ''' </summary>
    Protected Sub OnDragDelta(Sender As Object, e As DragDeltaEventArgs)
        Dim Thumb = TryCast(Sender, Thumb)
        If Thumb IsNot Nothing Then
            Select Case Thumb.Name
                Case "GripperTop"
                    OnGripperTopDeltaChanged(-e.VerticalChange)
                Case "GripperBottom"
                    OnGripperBottomDeltaChanged(e.VerticalChange)
                Case "GripperDrag"
                    OnGripperDragDeltaChanged(e.VerticalChange)
            End Select
        End If
    End Sub

    Protected Sub OnGripperTopDeltaChanged(Distance As Double)
        ' For example, with CurrentTopPosition 600 and CurrentHeight 60 the anchored bottom is
        ' 660. A VerticalChange of -30 gives Distance 30, so Top becomes 570 and the height 90.
        DesiredLocation = New CanvasLocation With {.Top = CDbl(GetValue(Canvas.TopProperty)) - Distance, .Bottom = CurrentBottomFromTop}
    End Sub

    ''' <summary>
    ''' For example, with Top 600, ParentHeight 1440, Height 60 and Distance 900, min(960, 840)
    ''' gives a Height of 840.
    ''' </summary>
    Protected Sub OnGripperBottomDeltaChanged(Distance As Double)
        ' This sets Height directly, between the MinHeight floor and the space left below Top.
        ' The clamp in OnDesiredLocationChanged does not run for the bottom gripper.
        Height = Math.Min(Math.Max(Height + Distance, MinHeight), Math.Max(ParentHeight - Top, MinHeight))
    End Sub

    Protected Sub OnGripperDragDeltaChanged(Distance As Double)
        ' Deltas add up across the drag. Each change re-runs OnDesiredOffsetChanged, and a delta
        ' of zero leaves the value equal and fires nothing.
        DesiredOffset += Distance
    End Sub

    Protected Sub OnSlotActivated(sender As Object, e As MouseButtonEventArgs)
        ' A double-click on any thumb executes the command with the control as its parameter.
        ' CanExecute is not consulted first.
        GripperActivated.Execute(Me)
    End Sub

    Public Overrides Sub OnApplyTemplate()
        MyBase.OnApplyTemplate()
        ' Every part is looked up before any check runs, so the first missing part, in this order,
        ' names the exception.
        DraggableRectangle = TryCast(Template.FindName("DraggableRectangle", Me), Border)
        GripperTop = TryCast(Template.FindName("GripperTop", Me), Thumb)
        GripperBottom = TryCast(Template.FindName("GripperBottom", Me), Thumb)
        GripperDrag = TryCast(Template.FindName("GripperDrag", Me), Thumb)
        If DraggableRectangle Is Nothing Then Throw New NullReferenceException("DraggableRectangle Not Found In Template")
        If GripperTop Is Nothing Then Throw New NullReferenceException("GripperTop Not Found In Template")
        If GripperBottom Is Nothing Then Throw New NullReferenceException("GripperBottom Not Found In Template")
        If GripperDrag Is Nothing Then Throw New NullReferenceException("GripperDrag Not Found In Template")
        ' All three thumbs share one handler per event; the handlers branch on Thumb.Name.
        AddHandler GripperTop.DragDelta, AddressOf OnDragDelta
        AddHandler GripperBottom.DragDelta, AddressOf OnDragDelta
        AddHandler GripperDrag.DragDelta, AddressOf OnDragDelta
        AddHandler GripperTop.DragStarted, AddressOf OnDragStarted
        AddHandler GripperBottom.DragStarted, AddressOf OnDragStarted
        AddHandler GripperDrag.DragStarted, AddressOf OnDragStarted
        AddHandler GripperTop.DragCompleted, AddressOf OnDragComplete
        AddHandler GripperBottom.DragCompleted, AddressOf OnDragComplete
        AddHandler GripperDrag.DragCompleted, AddressOf OnDragComplete
        AddHandler GripperTop.MouseDoubleClick, AddressOf OnSlotActivated
        AddHandler GripperBottom.MouseDoubleClick, AddressOf OnSlotActivated
        AddHandler GripperDrag.MouseDoubleClick, AddressOf OnSlotActivated
    End Sub

    ''' <summary>
    ''' The slot is rebuilt from the baseline, CurrentTopPosition to CurrentTopPosition +
    ''' CurrentHeight, through the DesiredLocation clamp.
    ''' </summary>
    Public Sub ResetLayout()
        DesiredLocation = New CanvasLocation With {.Top = CurrentTopPosition, .Bottom = CurrentBottomFromTop}
    End Sub
End Class

Namespace CalendarSelectionEventing

''' <summary>
''' These arguments carry the slot edges in layout units together with the ParentHeight they were
''' measured against, so times can be derived later.
''' </summary>
Public Class ChangeDesiredSizeArgs
    Inherits RoutedEventArgs

    Public Property ParentHeight As Double
    Public Property Top As Double
    Public Property Bottom As Double

    Public ReadOnly Property StartTime As TimeSpan
        Get
            Return ConvertLayoutPositionToTimeSpan(Top)
        End Get
    End Property

    ''' <summary>
    ''' A position maps linearly onto 1440 minutes. With ParentHeight 720, a Top of 300 gives 600
    ''' minutes (10:00). A ParentHeight of zero or less returns a zero TimeSpan rather than
    ''' dividing.
    ''' </summary>
    Private Function ConvertLayoutPositionToTimeSpan(ByVal position As Double) As TimeSpan
        If ParentHeight <= 0 Then
            Return New TimeSpan
        End If
        Return TimeSpan.FromMinutes(position * 1440 / ParentHeight)
    End Function

    Public ReadOnly Property EndTime As TimeSpan
        Get
            Return ConvertLayoutPositionToTimeSpan(Bottom)
        End Get
    End Property

    ''' <summary>
    ''' This is the same floor of 1 as CanvasLocation.Height, taken from the reported edges.
    ''' </summary>
    Public ReadOnly Property Height As Double
        Get
            Return Math.Max((Bottom - Top), 1)
        End Get
    End Property
End Class

End Namespace
