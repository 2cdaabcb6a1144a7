' Shows a callout control as an adorner on the current shell page, placed next to a chosen
' element, and removes it when the user moves on. The base adorned element is the page, while the
' element the callout points at is kept separately. The content is hosted in a ContentPresenter
' that is the adorner's only visual child. MeasureOverride decides whether the callout goes above
' or below the element by comparing the space on each side, and ArrangeOverride then works out
' position, size, min and max limits and the anchor point from that alignment. Mouse wheel, mouse
' down, mouse leave, focus loss, layout changes and an optional timer all end in Close or Dispose,
' which detach the handlers and remove the adorner from its layer.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Media
Imports System.Windows.Input
Imports System.Windows.Threading
Imports System.Windows.Data


Public Class ToolTipBase
    Inherits Adorner
    Implements IDisposable

#Region " Public Fields "
    ''' <summary>
    ''' DisplayTime is in seconds, because Initialize passes it as the seconds part of a TimeSpan.
    ''' The default is 5.
    ''' </summary>
    Public Shared ReadOnly DisplayTimeProperty As DependencyProperty = DependencyProperty.Register("DisplayTime", GetType(Integer), GetType(ToolTipBase), New PropertyMetadata(5))
    Public Shared ReadOnly AlignmentProperty As DependencyProperty = DependencyProperty.Register("Alignment", GetType(ControlAlignment), GetType(ToolTipBase), New PropertyMetadata(ControlAlignment.BottomLeft))
    Public Shared ReadOnly PositionXProperty As DependencyProperty = DependencyProperty.Register("PositionX", GetType(Double), GetType(ToolTipBase), New PropertyMetadata(Double.NaN))
    Public Shared ReadOnly PositionYProperty As DependencyProperty = DependencyProperty.Register("PositionY", GetType(Double), GetType(ToolTipBase), New PropertyMetadata(Double.NaN))
    Public Shared ReadOnly OffsetXProperty As DependencyProperty = DependencyProperty.Register("OffsetX", GetType(Double), GetType(ToolTipBase), New PropertyMetadata(0.0))
    Public Shared ReadOnly OffsetYProperty As DependencyProperty = DependencyProperty.Register("OffsetY", GetType(Double), GetType(ToolTipBase), New PropertyMetadata(0.0))
    ''' <summary>
    ''' A NaN default for the four size limits means no limit, because EnsureSizeConstraints skips
    ''' any limit that is NaN. Each property is registered with plain PropertyMetadata, so setting
    ''' one does not itself invalidate layout.
    ''' </summary>
    Public Shared ReadOnly HeightMaximumProperty As DependencyProperty = DependencyProperty.Register("HeightMaximum", GetType(Double), GetType(ToolTipBase), New PropertyMetadata(Double.NaN))
    Public Shared ReadOnly WidthMaximumProperty As DependencyProperty = DependencyProperty.Register("WidthMaximum", GetType(Double), GetType(ToolTipBase), New PropertyMetadata(Double.NaN))
    Public Shared ReadOnly HeightMinimumProperty As DependencyProperty = DependencyProperty.Register("HeightMinimum", GetType(Double), GetType(ToolTipBase), New PropertyMetadata(Double.NaN))
    Public Shared ReadOnly WidthMinimumProperty As DependencyProperty = DependencyProperty.Register("WidthMinimum", GetType(Double), GetType(ToolTipBase), New PropertyMetadata(Double.NaN))
    ''' <summary>
    ''' This bubbling routed event backs the ToolTipClose custom event declared further down.
    ''' </summary>
    Public Shared ReadOnly ToolTipCloseEvent As RoutedEvent = EventManager.RegisterRoutedEvent("ToolTipClose", RoutingStrategy.Bubble, GetType(RoutedEventHandler), GetType(ToolTipBase))
#End Region

#Region " Private Fields "
    ''' <summary>
    ''' This is created in Initialize only when DisplayTime is above zero, so it can be Nothing. The
    ''' DisplayTime setter checks for that before stopping it.
    ''' </summary>
    Public m_DisplayTimer As DispatcherTimer
    ''' <summary>
    ''' This holds the adorner's visual children, and VisualChildrenCount and GetVisualChild report
    ''' them to WPF. Initialize adds the ContentPresenter as its single entry.
    ''' </summary>
    Private m_visuals As VisualCollection
    Private m_ContentPresenter As ContentPresenter
    Private m_Initialized As Boolean = False
    Private m_InitalSize As Size
    ''' <summary>
    ''' This is the element the callout is positioned against. It is distinct from AdornedElement,
    ''' which is the shell page passed to the base constructor.
    ''' </summary>
    Private m_AdorningElement As FrameworkElement
    Private disposedValue As Boolean
#End Region

#Region " Enumerations "
    Public Enum ControlAlignment
        BottomRight
        BottomLeft
        TopRight
        TopLeft
    End Enum
#End Region

#Region " Constructors "
    ''' <summary>
    ''' Each constructor adorns ShellPage.CurrentPage rather than the given element, so the callout
    ''' can extend anywhere over the page.
    ''' </summary>
    Public Sub New(ByVal AdorningElement As FrameworkElement, ByVal CalloutContentControlElement As CalloutContentControl)
        MyBase.New(ShellPage.CurrentPage)
        Initialize(AdorningElement, CalloutContentControlElement)
    End Sub

    Public Sub New(ByVal AdorningElement As FrameworkElement, ByVal CalloutContentControlElement As CalloutContentControl, ByVal ControlDisplayTime As Integer)
        MyBase.New(ShellPage.CurrentPage)
        ' DisplayTime is set before Initialize because Initialize reads it to decide whether to
        ' create the timer and with what interval.
        Me.DisplayTime = ControlDisplayTime
        Initialize(AdorningElement, CalloutContentControlElement)
    End Sub

#End Region

#Region " Private Properties "
    'These two properties are used to determine which side of the control calloutcontentcontrol will be displayed.
    'When measures the greatest space available and then positioned the calloutcontentcontrol to the side with the most space. 
    Private ReadOnly Property DistanceAboveElement() As Double
        Get
            ' Like every position here, this is the halved coordinate from
            ' GetAdorningElementPosition.
            Return GetAdorningElementPosition.Y
        End Get
    End Property

    Private ReadOnly Property DistanceBelowElement() As Double
        Get
            ' Example: page height 600, element at page Y 200 (halved to 100), height 20: 600
            ' - 10 - 200 + 2 = 392. The 0.001 floor keeps the height term positive for
            ' zero-height elements.
            Return ShellHeight - ((Math.Max(AdorningElement.ActualHeight, 0.001)) / 2) - (DistanceAboveElement * 2) + 2
        End Get
    End Property

    Protected Overrides ReadOnly Property VisualChildrenCount() As Integer
        Get
            Return m_visuals.Count
        End Get
    End Property

    ''' <summary>
    ''' Until the control is initialized, this reports the content's current DesiredSize, which
    ''' changes with each measure.
    ''' </summary>
    Protected ReadOnly Property InitialSize() As Size
        Get
            If m_Initialized Then
                Return m_InitalSize
            Else
                Return Content.DesiredSize
            End If
        End Get
    End Property

    Protected ReadOnly Property DesiredBottomRightWidth() As Double
        Get
            ' The width from the element's (halved) X to the right edge of the page, floored at 0.
            ' Example: page width 800 and X 150 give 650.
            Return Math.Max((ShellWidth - GetAdorningElementPosition.X), 0)
        End Get
    End Property

#End Region

#Region " Public Properties "
    Public Property Content() As CalloutContentControl
        Get
            ' TryCast returns Nothing if the presenter holds anything other than a
            ' CalloutContentControl.
            Return TryCast(m_ContentPresenter.Content, CalloutContentControl)
        End Get
        Set(ByVal value As CalloutContentControl)
            m_ContentPresenter.Content = value
        End Set
    End Property

    Public ReadOnly Property MyAdornerLayer() As AdornerLayer
        Get
            ' This is the layer of the page the adorner was built on. DisposeMe uses it to remove
            ' the adorner.
            Return AdornerLayer.GetAdornerLayer(AdornedElement)
        End Get
    End Property

    Public Shadows ReadOnly Property AdornedElement() As FrameworkElement
        Get
            ' Shadows the base property to return a FrameworkElement, which PointFromScreen needs
            ' in GetAdorningElementPosition.
            Return CType(MyBase.AdornedElement, FrameworkElement)
        End Get
    End Property

    Public ReadOnly Property AdorningElement() As FrameworkElement
        Get
            Return m_AdorningElement
        End Get
    End Property

    Public ReadOnly Property ShellHeight() As Double
        Get
            ' The page's ActualHeight is not floored, unlike ShellWidth.
            Return ShellPage.CurrentPage.ActualHeight
        End Get
    End Property

    Public ReadOnly Property ShellWidth() As Double
        Get
            Return Math.Max(ShellPage.CurrentPage.ActualWidth, 0)
        End Get
    End Property

    Public Property ContentVerticalAlignment() As VerticalAlignment
        Get
            Return m_ContentPresenter.VerticalAlignment
        End Get
        Set(ByVal value As VerticalAlignment)
            m_ContentPresenter.VerticalAlignment = value
        End Set
    End Property

    Public Property ContentHorizontalAlignment() As HorizontalAlignment
        Get
            Return m_ContentPresenter.HorizontalAlignment
        End Get
        Set(ByVal value As HorizontalAlignment)
            m_ContentPresenter.HorizontalAlignment = value
        End Set
    End Property

    Public Property DisplayTime() As Integer
        Get
            Return CType(GetValue(DisplayTimeProperty), Integer)
        End Get
        Set(ByVal value As Integer)
            ' A non-positive value stops a running timer. A positive value only updates the
            ' property and does not recreate or restart the timer.
            If value > 0 Then
            Else
                If Not m_DisplayTimer Is Nothing Then m_DisplayTimer.Stop()
            End If
            SetValue(DisplayTimeProperty, value)
        End Set
    End Property

    Public Property Alignment() As ControlAlignment
        Get
            Return CType(GetValue(AlignmentProperty), ControlAlignment)
        End Get
        Set(ByVal value As ControlAlignment)
            SetValue(AlignmentProperty, value)
        End Set
    End Property

    Public Overloads Property PositionX() As Double
        Get
            Return CType(GetValue(PositionXProperty), Double)
        End Get
        Set(ByVal value As Double)
            SetValue(PositionXProperty, value)
        End Set
    End Property

    Public Overloads Property PositionY() As Double
        Get
            Return CType(GetValue(PositionYProperty), Double)
        End Get
        Set(ByVal value As Double)
            SetValue(PositionYProperty, value)
        End Set
    End Property

    Public Property OffsetX() As Double
        Get
            Return CType(GetValue(OffsetXProperty), Double)
        End Get
        Set(ByVal value As Double)
            SetValue(OffsetXProperty, value)
        End Set
    End Property

    Public Property OffsetY() As Double
        Get
            Return CType(GetValue(OffsetYProperty), Double)
        End Get
        Set(ByVal value As Double)
            SetValue(OffsetYProperty, value)
        End Set
    End Property

    Public Property HeightMaximum() As Double
        Get
            Return CType(GetValue(HeightMaximumProperty), Double)
        End Get
        Set(ByVal value As Double)
            SetValue(HeightMaximumProperty, value)
        End Set
    End Property

    Public Property WidthMaximum() As Double
        Get
            Return CType(GetValue(WidthMaximumProperty), Double)
        End Get
        Set(ByVal value As Double)
            SetValue(WidthMaximumProperty, value)
        End Set
    End Property

    Public Property HeightMinimum() As Double
        Get
            Return CType(GetValue(HeightMinimumProperty), Double)
        End Get
        Set(ByVal value As Double)
            SetValue(HeightMinimumProperty, value)
        End Set
    End Property

    Public Property WidthMinimum() As Double
        Get
            Return CType(GetValue(WidthMinimumProperty), Double)
        End Get
        Set(ByVal value As Double)
            SetValue(WidthMinimumProperty, value)
        End Set
    End Property
#End Region

#Region " Events "
    ''' <summary>
    ''' The custom event keeps its handlers in the routed-event system, so they are raised through
    ''' RaiseEvent with the routed args and bubble up from this adorner.
    ''' </summary>
    Public Custom Event ToolTipClose As RoutedEventHandler
        AddHandler(ByVal value As RoutedEventHandler)
            Me.AddHandler(ToolTipCloseEvent, value)
        End AddHandler

        RemoveHandler(ByVal value As RoutedEventHandler)
            Me.RemoveHandler(ToolTipCloseEvent, value)
        End RemoveHandler

        RaiseEvent(ByVal sender As Object, ByVal e As RoutedEventArgs)
            Me.RaiseEvent(e)
        End RaiseEvent
    End Event
#End Region

#Region " Event Handlers "
    ''' <summary>
    ''' The handlers go on once the adorner is loaded. MouseLeave and keyboard focus loss on the
    ''' target element dispose the callout, a layout pass on it can close it, and any wheel or mouse
    ''' press anywhere on the page closes it. DisposeMe detaches the same set.
    ''' </summary>
    Private Sub OnLoaded(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Loaded
        AdorningElement.AddHandler(UIElement.MouseLeaveEvent, New RoutedEventHandler(AddressOf Handles_OnMouseLeave))
        AdorningElement.AddHandler(UIElement.LostKeyboardFocusEvent, New RoutedEventHandler(AddressOf Handles_OnLostFocus))
        AdorningElement.AddHandler(UIElement.LostKeyboardFocusEvent, New RoutedEventHandler(AddressOf Handles_OnLostFocus))
        AddHandler AdorningElement.LayoutUpdated, AddressOf AdorningElement_LayoutUpdated
        AddHandler ShellPage.CurrentPage.PreviewMouseWheel, AddressOf Page_PreviewMouseWheel
        AddHandler ShellPage.CurrentPage.PreviewMouseDown, AddressOf Page_PreviewMouseDown
    End Sub

    ''' <summary>
    ''' This is a preview (tunnelling) event on the page, so the callout closes before any element
    ''' under the mouse handles the wheel.
    ''' </summary>
    Private Sub Page_PreviewMouseWheel(ByVal sender As Object, ByVal e As MouseWheelEventArgs)
        Me.Close()
    End Sub

    Private Sub Page_PreviewMouseDown(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
        Me.Close()
    End Sub

    Private Sub AdorningElement_LayoutUpdated(ByVal sender As Object, ByVal e As System.EventArgs)
        ' While keyboard focus is inside the callout, layout changes of the element only force a
        ' re-measure, so the callout follows the element. Without such focus, any layout pass of
        ' the element closes the callout.
        If IsKeyboardFocusWithin Then
            InvalidateMeasure()
        Else
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' This is the timer's tick callback from Initialize. Stopping the timer first means it cannot
    ''' tick again before disposal completes.
    ''' </summary>
    Private Sub DisplayFinished(ByVal Sender As Object, ByVal e As EventArgs)
        m_DisplayTimer.Stop()
        Dispose()
    End Sub

    Private Sub Handles_OnMouseLeave(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dispose()
    End Sub

    Private Sub Handles_OnLostFocus(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dispose()
    End Sub
#End Region

#Region " Protected Methods "
    Protected Overrides Function MeasureOverride(ByVal constraint As System.Windows.Size) As System.Windows.Size
        ' Drop style (the below-element look) is assumed first. SetAnchorPoint switches it off
        ' later if the callout ends up above the element.
        Content.IsDropStyle = True
        'This method measures the desired sizes for both this and the content
        Try
            ' The presenter and the content are both invalidated and measured fully each time, so
            ' DesiredSize reflects the current content before any placement is decided.
            m_ContentPresenter.InvalidateMeasure()
            Content.InvalidateMeasure()
            Content.MeasureMax()
            m_ContentPresenter.MeasureMax()
            'Determine what side of the screen to display the callout on
            Dim CalloutHeight As Double = DetermineHeight() + 5
            'detect if control requires more room below it then above it and realign if requried
            If CalloutHeight > DistanceBelowElement AndAlso DistanceAboveElement > DistanceBelowElement Then
                Select Case Alignment
                    Case ControlAlignment.BottomLeft
                        Alignment = ControlAlignment.TopLeft
                    Case ControlAlignment.BottomRight
                        Alignment = ControlAlignment.TopRight
                End Select
            Else
                Select Case Alignment
                    Case ControlAlignment.TopLeft
                        Alignment = ControlAlignment.BottomLeft
                    Case ControlAlignment.TopRight
                        Alignment = ControlAlignment.BottomRight
                End Select
            End If
        Catch ex As Exception
            Throw ex
        End Try
        ' The content's DesiredSize is returned, not the constraint, so the adorner asks for
        ' exactly what the callout needs.
        Return Content.DesiredSize
    End Function

    Protected Overrides Function ArrangeOverride(ByVal finalSize As Size) As Size

        ' The alignment chosen in MeasureOverride drives both the point and the size here. The
        ' point's coordinates are replaced by DetermineX and DetermineY straight away.
        Dim Position As New Point(PositionX, PositionY)
        Position.X = DetermineX()
        Position.Y = DetermineY()

        Dim Size As New Size
        Size.Width = DetermineWidth()
        Size.Height = DetermineHeight()

        ' The min and max limits are applied to the computed size before it is used for the
        ' adorner's own Width and Height and for the arrange rectangle.
        EnsureSizeConstraints(Size)

        'Force uses to call setanchorpoint
        Me.SetAnchorPoint(GetAdorningElementPosition.X - Position.X)

        Me.Height = Size.Height
        Me.Width = Size.Width

        m_ContentPresenter.InvalidateMeasure()
        Content.InvalidateMeasure()
        Content.MeasureMax()
        m_ContentPresenter.MeasureMax()

        ' The presenter and the content get the same rectangle in adorner coordinates, so the
        ' content sits exactly where the presenter is placed.
        m_ContentPresenter.Arrange(New Rect(Position.X, Position.Y, Size.Width, Size.Height))
        Content.Arrange(New Rect(Position.X, Position.Y, Size.Width, Size.Height))
        Return Content.DesiredSize
    End Function

    Protected Overrides Function GetVisualChild(ByVal index As Integer) As Visual
        Return (m_visuals(index))
    End Function
#End Region

#Region " Private Methods "
    Private Sub Initialize(ByVal AdorningElement As FrameworkElement, ByVal CalloutContentControlElement As CalloutContentControl)
        'Setup Adorning element
        m_AdorningElement = AdorningElement
        'Setup Visual Collection
        m_visuals = New VisualCollection(Me)

        m_ContentPresenter = New ContentPresenter()
        m_visuals.Add(m_ContentPresenter)
        ' Binding the adorner's Visibility to the target element's Visibility hides the callout
        ' whenever the element is hidden or collapsed.
        Dim MyBinding As New Binding("Visibility")
        MyBinding.Source = m_AdorningElement
        SetBinding(Adorner.VisibilityProperty, MyBinding)

        If DisplayTime > 0 Then
            ' The timer is created with the current dispatcher, and its tick goes to
            ' DisplayFinished. Example: DisplayTime 5 gives a five-second interval.
            m_DisplayTimer = New DispatcherTimer(New TimeSpan(0, 0, DisplayTime), DispatcherPriority.Normal, AddressOf DisplayFinished, Dispatcher.CurrentDispatcher)
        End If

        'Setup ContentPresentor
        Content = CalloutContentControlElement
        ' Left and top alignment on both the content and the presenter let the arrange rectangle
        ' alone decide where the callout sits.
        Content.HorizontalAlignment = HorizontalAlignment.Left
        Content.VerticalAlignment = VerticalAlignment.Top
        m_ContentPresenter.HorizontalAlignment = HorizontalAlignment.Left
        m_ContentPresenter.VerticalAlignment = VerticalAlignment.Top

    End Sub

    Public Function DetermineHeight() As Double

        Dim ReturnHeight As Double = 0
        ' The content's desired height is capped at the page height, so the callout is never
        ' taller than the shell.
        Return Math.Min(Content.DesiredSize.Height, ShellHeight)

    End Function

    Private Function DetermineWidth() As Double
        Dim ReturnWidth As Double = 0
        ReturnWidth = Math.Min(Content.DesiredSize.Width, ShellWidth)
        Return ReturnWidth

    End Function

    ''' <summary>
    ''' The size is changed in place through ByRef. Maxima are applied before minima, so when a
    ''' minimum is larger than a maximum the minimum wins. Example: HeightMaximum 100 and
    ''' HeightMinimum 150 turn a height of 200 into 150.
    ''' </summary>
    Private Sub EnsureSizeConstraints(ByRef DesiredSize As Size)
        If Not (Double.IsNaN(HeightMaximum)) And DesiredSize.Height > HeightMaximum Then DesiredSize.Height = HeightMaximum
        If Not (Double.IsNaN(WidthMaximum)) And DesiredSize.Width > WidthMaximum Then DesiredSize.Width = WidthMaximum
        If Not (Double.IsNaN(HeightMinimum)) And DesiredSize.Height < HeightMinimum Then DesiredSize.Height = HeightMinimum
        If Not (Double.IsNaN(WidthMinimum)) And DesiredSize.Width < WidthMinimum Then DesiredSize.Width = WidthMinimum

    End Sub

    Private Function DetermineX() As Double
        Dim ReturnX As Double = 0
        Select Case Me.Alignment
            Case ControlAlignment.BottomLeft, ControlAlignment.TopLeft
                ' Both alignment groups use the same formula: the element's X, capped at half the
                ' free page width and floored at 0. Example: page width 800, initial width 200 and
                ' element X 150 give min((800-200-5)/2 = 297.5, 150) = 150.
                ReturnX = Math.Max(Math.Min((ShellWidth - InitialSize.Width - 5) / 2, GetAdorningElementPosition.X), 0)
            Case ControlAlignment.BottomRight, ControlAlignment.TopRight
                ReturnX = Math.Max(Math.Min((ShellWidth - InitialSize.Width - 5) / 2, GetAdorningElementPosition.X), 0)
        End Select
        Return ReturnX
    End Function

    Private Function DetermineY() As Double

        Dim RetrunY As Double = 0
        Select Case Me.Alignment
            Case ControlAlignment.BottomLeft
                ' Below the element: its Y plus half its height plus a 5 margin. Example: Y 100
                ' with height 20 gives 115.
                RetrunY = GetAdorningElementPosition.Y + (AdorningElement.ActualHeight / 2) + 5
            Case ControlAlignment.BottomRight
                RetrunY = GetAdorningElementPosition.Y + (AdorningElement.ActualHeight / 2) + 5
            Case ControlAlignment.TopLeft
                ' Above the element: its Y minus half the callout height and a 5 margin. Example:
                ' Y 100 with callout height 80 gives 100 - (40 + 5) = 55.
                RetrunY = GetAdorningElementPosition.Y - ((DetermineHeight() / 2) + 5)
            Case ControlAlignment.TopRight
                RetrunY = GetAdorningElementPosition.Y - ((DetermineHeight() / 2) + 5)
        End Select

        Return RetrunY

    End Function

    Public Sub SetAnchorPoint(ByVal LeftPosition As Double)
        ' Bottom alignments turn drop style on and top alignments turn it off. Only the left
        ' alignments recompute the anchor, as LeftPosition divided by half the content width.
        ' Example: LeftPosition 40 with content width 200 gives 0.4. A gap of exactly 0 becomes
        ' 0.02 instead. The right alignments keep whatever anchor was set before.
        Select Case Me.Alignment
            Case ControlAlignment.BottomLeft
                If Not Content.IsDropStyle Then
                    Content.IsDropStyle = True
                End If
                If LeftPosition = 0 Then
                    Content.AncorHorizontalPosition = 0.02
                Else
                    Content.AncorHorizontalPosition = LeftPosition / (Content.DesiredSize.Width / 2)
                End If
            Case ControlAlignment.BottomRight
                If Not Content.IsDropStyle Then
                    Content.IsDropStyle = True
                End If
            Case ControlAlignment.TopLeft
                If Content.IsDropStyle Then
                    Content.IsDropStyle = False
                End If
                If LeftPosition = 0 Then
                    Content.AncorHorizontalPosition = 0.02
                Else
                    Content.AncorHorizontalPosition = LeftPosition / (Content.DesiredSize.Width / 2)
                End If
            Case ControlAlignment.TopRight
                If Content.IsDropStyle Then
                    Content.IsDropStyle = False
                End If
        End Select
    End Sub

    Public Function GetAdorningElementPosition() As Point
        Try
            Dim ReturnPoint As New Point(0, 0)
            ' The element's origin is taken to screen coordinates and back into the page's
            ' coordinates, so the result is the element's position on the page whatever its
            ' nesting.
            ReturnPoint = AdornedElement.PointFromScreen(AdorningElement.PointToScreen(New Point(0, 0)))
            ' An exact 0 on either axis becomes 0.01, and both axes are then halved. Example: a
            ' page position of (300, 200) gives (150, 100), and (0, 40) gives (0.005, 20).
            ReturnPoint = New Point(CDbl(IIf(ReturnPoint.X = 0, 0.01, ReturnPoint.X)) / 2, CDbl(IIf(ReturnPoint.Y = 0, 0.01, ReturnPoint.Y)) / 2)
            Return ReturnPoint
        Catch
            ' On failure the callout is closed, and the function falls through to return the
            ' default Point, (0, 0).
            Me.Close()
        End Try
    End Function

    Public Overloads Sub Close()
        ' Close detaches and removes the adorner but does not set disposedValue, so a later
        ' Dispose still runs its full body.
        DisposeMe(True)
    End Sub

    Public Overloads Sub DisposeMe(ByVal Value As Boolean)
        ' The element handlers are detached only while m_AdorningElement is still set, because
        ' Dispose clears it after calling DisposeMe. The page handlers are always detached.
        If Not m_AdorningElement Is Nothing Then
            m_AdorningElement.RemoveHandler(UIElement.MouseLeaveEvent, New RoutedEventHandler(AddressOf Handles_OnMouseLeave))
            m_AdorningElement.RemoveHandler(UIElement.LostKeyboardFocusEvent, New RoutedEventHandler(AddressOf Handles_OnLostFocus))
            m_AdorningElement.RemoveHandler(UIElement.LostKeyboardFocusEvent, New RoutedEventHandler(AddressOf Handles_OnLostFocus))
            RemoveHandler m_AdorningElement.LayoutUpdated, AddressOf AdorningElement_LayoutUpdated
        End If
        RemoveHandler ShellPage.CurrentPage.PreviewMouseWheel, AddressOf Page_PreviewMouseWheel
        RemoveHandler ShellPage.CurrentPage.PreviewMouseDown, AddressOf Page_PreviewMouseDown
        ' Removing the adorner from its layer is what takes the callout off the screen.
        If Not MyAdornerLayer Is Nothing Then
            MyAdornerLayer.Remove(Me)
        End If
        Me.Finalize()
    End Sub

    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        ' disposedValue makes repeated Dispose calls do nothing but set the flag again. Handlers
        ' from mouse leave, focus loss and the timer can each call Dispose.
        If Not Me.disposedValue Then
            If disposing Then
                Me.DisposeMe(True)
                ' The element and the presenter are cleared only after DisposeMe has used them to
                ' detach handlers and leave the adorner layer.
                m_AdorningElement = Nothing
                m_ContentPresenter = Nothing
            End If
            MyBase.Finalize()
            Me.Finalize()
            Me.ParentLayoutInvalidated(Me)
        End If
        Me.disposedValue = True
    End Sub
#End Region

#Region " IDisposable Support "
    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        ' Finalization is suppressed because Dispose(True) has already done the cleanup.
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
