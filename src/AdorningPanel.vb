' Shows a panel or callout as a WPF adorner on the current shell page and places it next to a
' separate target element, then closes it when the user moves away. The constructors copy the
' content's alignments and call Initialize, which builds a visual tree with one ContentPresenter
' and holds the target and the content through weak references. On Loaded, mouse, focus and
' page-layout handlers are hooked; each of them funnels into CloseOnConditions, which calls
' Dispose. Each layout pass runs MeasureOverride, which records the first real content size and
' may flip the vertical side when space runs short. ArrangeOverride then computes position, size
' and callout anchor from that chosen alignment. Dispose removes the adorner from its layer and
' unhooks the handlers; a timer or CloseCommand can also close it.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Documents
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Threading
Imports Tormevo.Framework

''' <summary>
''' The base adorner is given the shell page, so AdornedElement is always that page; the element the
''' panel points at is kept separately in m_AdorningElement.
''' </summary>
Public Class AdorningPanel
    Inherits System.Windows.Documents.Adorner
    Implements IDisposable

#Region " Variables "
    '----------------------------------------------------------------------
    'Variables
    '----------------------------------------------------------------------
    Public m_DisplayTimer As DispatcherTimer

    ''' <summary>
    ''' Holds the single ContentPresenter, so VisualChildrenCount and GetVisualChild expose exactly
    ''' one child.
    ''' </summary>
    Private m_visuals As VisualCollection
    Private m_ContentPresenter As ContentPresenter
    ''' <summary>
    ''' Set once the content first measures to a positive, finite size; until then InitialSize falls
    ''' back to the current DesiredSize.
    ''' </summary>
    Private m_Initialized As Boolean
    ''' <summary>
    ''' First real content size, used by CheckSpaceBelow and CheckSpaceAbove so the flip decision
    ''' does not follow later clamped sizes.
    ''' </summary>
    Private m_InitalSize As Size
    ''' <summary>
    ''' Weak, so the panel does not keep the target alive; once it is collected AdorningElement
    ''' returns Nothing and the callers dispose.
    ''' </summary>
    Private m_AdorningElement As WeakReference
    Private m_Content As WeakReference
    ''' <summary>
    ''' Makes the body of Dispose run at most once.
    ''' </summary>
    Private disposedValue As Boolean

    ''' <summary>
    ''' Registered default is True; the AdorningPanelContentControl constructors set it to False,
    ''' and the CalloutContentControl ones keep True, which turns on anchor placement and the
    ''' vertical gap.
    ''' </summary>
    Public Shared ReadOnly IsCalloutProperty As DependencyProperty = DependencyProperty.Register("IsCallout",
           GetType(Boolean),
           GetType(AdorningPanel),
           New PropertyMetadata(True))
    ''' <summary>
    ''' Half of this, at least 0.0001, becomes the docked vertical gap; with the default 10 the gap
    ''' is 5.
    ''' </summary>
    Public Shared ReadOnly CalloutAnchorHeightProperty As DependencyProperty = DependencyProperty.Register("CalloutAnchorHeight",
           GetType(Double),
           GetType(AdorningPanel),
           New PropertyMetadata(10.0))
    ''' <summary>
    ''' Seconds before the panel closes itself; 0 means no timer.
    ''' </summary>
    Public Shared ReadOnly DisplayTimeProperty As DependencyProperty = DependencyProperty.Register("DisplayTime",
           GetType(Integer),
           GetType(AdorningPanel),
           New PropertyMetadata(0))
    ''' <summary>
    ''' When True, CloseOnConditions also requires keyboard focus to be outside both element and
    ''' panel; when False, only the mouse matters.
    ''' </summary>
    Public Shared ReadOnly FocusControledProperty As DependencyProperty = DependencyProperty.Register("FocusControled",
           GetType(Boolean),
           GetType(AdorningPanel),
           New PropertyMetadata(True))
    ''' <summary>
    ''' Requested side; its setter also copies the value into the Actual property.
    ''' </summary>
    Public Shared ReadOnly AdornedHorizontalAlignmentProperty As DependencyProperty = DependencyProperty.Register("AdornedHorizontalAlignment",
        GetType(AdornedHorizontalAlignments),
        GetType(AdorningPanel),
        New PropertyMetadata(AdornedHorizontalAlignments.Left))
    Public Shared ReadOnly AdornedVerticalAlignmentProperty As DependencyProperty = DependencyProperty.Register("AdornedVerticalAlignment",
        GetType(AdornedVerticalAlignments),
        GetType(AdorningPanel),
        New PropertyMetadata(AdornedVerticalAlignments.BottomDocked))
    ''' <summary>
    ''' Side actually used for placement; MeasureOverride resets it to the requested value on each
    ''' pass, and only the vertical one can then be flipped.
    ''' </summary>
    Public Shared ReadOnly ActualAdornedHorizontalAlignmentProperty As DependencyProperty = DependencyProperty.Register("ActualAdornedHorizontalAlignment",
        GetType(AdornedHorizontalAlignments),
        GetType(AdorningPanel),
        New PropertyMetadata(AdornedHorizontalAlignments.Left))
    Public Shared ReadOnly ActualAdornedVerticalAlignmentProperty As DependencyProperty = DependencyProperty.Register("ActualAdornedVerticalAlignment",
        GetType(AdornedVerticalAlignments),
        GetType(AdorningPanel),
        New PropertyMetadata(AdornedVerticalAlignments.BottomDocked))
    ''' <summary>
    ''' When True, CloseOnConditions disposes only if the target element is gone, so mouse and focus
    ''' changes no longer close the panel.
    ''' </summary>
    Public Shared ReadOnly ContextModeProperty As DependencyProperty = DependencyProperty.Register("ContextMode",
        GetType(Boolean),
        GetType(AdorningPanel),
        New PropertyMetadata(False))
    Public Shared ReadOnly PositionXProperty As DependencyProperty = DependencyProperty.Register("PositionX",
        GetType(Double),
        GetType(AdorningPanel),
        New PropertyMetadata(Double.NaN))
    Public Shared ReadOnly PositionYProperty As DependencyProperty = DependencyProperty.Register("PositionY",
        GetType(Double),
        GetType(AdorningPanel),
        New PropertyMetadata(Double.NaN))
    ''' <summary>
    ''' Added after the alignment calculation and not clamped, so it can push the panel past the
    ''' shell edges.
    ''' </summary>
    Public Shared ReadOnly OffsetXProperty As DependencyProperty = DependencyProperty.Register("OffsetX",
        GetType(Double),
        GetType(AdorningPanel),
        New PropertyMetadata(0.0))
    Public Shared ReadOnly OffsetYProperty As DependencyProperty = DependencyProperty.Register("OffsetY",
        GetType(Double),
        GetType(AdorningPanel),
        New PropertyMetadata(0.0))
    ''' <summary>
    ''' NaN means no limit; the four limits are applied in EnsureSizeConstraints after the size is
    ''' capped to the shell, so a minimum can exceed the shell.
    ''' </summary>
    Public Shared ReadOnly HeightMaximumProperty As DependencyProperty = DependencyProperty.Register("HeightMaximum",
        GetType(Double),
        GetType(AdorningPanel),
        New PropertyMetadata(Double.NaN))
    Public Shared ReadOnly WidthMaximumProperty As DependencyProperty = DependencyProperty.Register("WidthMaximum",
        GetType(Double),
        GetType(AdorningPanel),
        New PropertyMetadata(Double.NaN))
    Public Shared ReadOnly HeightMinimumProperty As DependencyProperty = DependencyProperty.Register("HeightMinimum",
        GetType(Double),
        GetType(AdorningPanel),
        New PropertyMetadata(Double.NaN))
    Public Shared ReadOnly WidthMinimumProperty As DependencyProperty = DependencyProperty.Register("WidthMinimum",
        GetType(Double),
        GetType(AdorningPanel),
        New PropertyMetadata(Double.NaN))

#End Region

#Region " Constructors "
    '----------------------------------------------------------------------
    'Constructors
    '----------------------------------------------------------------------
    Public Sub New(AdorningElement As FrameworkElement, AdorningPanelElement As AdorningPanelContentControl)
        ' Attached to the shell page, so every position computed below is in page coordinates.
        MyBase.New(ShellPage.CurrentPage)

        'Set default values
        m_Initialized = False
        ' Plain panel content has no callout arrow, so anchor placement and the vertical gap are
        ' off.
        Me.IsCallout = False

        ' Copied once; later changes to the content's alignment properties are not followed.
        Me.AdornedHorizontalAlignment = AdorningPanelElement.AdornedHorizontalAlignment
        Me.AdornedVerticalAlignment = AdorningPanelElement.AdornedVerticalAlignment

        ' Must run before the binding below, because Initialize sets up Content and the presenter.
        Initialize(AdorningElement, AdorningPanelElement)

        ' Binds the content's close-command property to this panel's CloseCommand, so the content
        ' can close the panel.
        AdorningPanelElement.AddBinding(Of AdorningPanel)(Me, "CloseCommand", AdorningPanelContentControl.CloseAdornerCommandProperty, UpdateSourceTrigger.Default, Nothing, Nothing, BindingMode.Default)

    End Sub
    Public Sub New(AdorningElement As FrameworkElement, AdorningPanelElement As AdorningPanelContentControl, ControlDisplayTime As Integer)
        MyBase.New(ShellPage.CurrentPage)

        'Set default values
        m_Initialized = False
        Me.IsCallout = False

        Me.AdornedHorizontalAlignment = AdorningPanelElement.AdornedHorizontalAlignment
        Me.AdornedVerticalAlignment = AdorningPanelElement.AdornedVerticalAlignment
        ' Set before Initialize because Initialize reads DisplayTime to decide whether to create
        ' the timer.
        Me.DisplayTime = ControlDisplayTime

        Initialize(AdorningElement, AdorningPanelElement)

        AdorningPanelElement.AddBinding(Of AdorningPanel)(Me, "CloseCommand", AdorningPanelContentControl.CloseAdornerCommandProperty, UpdateSourceTrigger.Default, Nothing, Nothing, BindingMode.Default)
    End Sub
    ''' <summary>
    ''' IsCallout keeps its default True here, so ArrangeOverride will position the callout's
    ''' anchor.
    ''' </summary>
    Public Sub New(AdorningElement As FrameworkElement, AdorningPanelElement As CalloutContentControl)
        MyBase.New(ShellPage.CurrentPage)

        'Set default values
        m_Initialized = False

        Me.AdornedHorizontalAlignment = AdorningPanelElement.AdornedHorizontalAlignment
        Me.AdornedVerticalAlignment = AdorningPanelElement.AdornedVerticalAlignment

        Initialize(AdorningElement, AdorningPanelElement)

        AdorningPanelElement.AddBinding(Of AdorningPanel)(Me, "CloseCommand", CalloutContentControl.CloseAdornerCommandProperty, UpdateSourceTrigger.Default, Nothing, Nothing, BindingMode.Default)
    End Sub
    Public Sub New(AdorningElement As FrameworkElement, AdorningPanelElement As CalloutContentControl, ControlDisplayTime As Integer)
        MyBase.New(ShellPage.CurrentPage)

        'Set default values
        m_Initialized = False
        ' Set before Initialize for the same reason as in the other timed overload: the timer is
        ' created there.
        Me.DisplayTime = ControlDisplayTime
        Me.AdornedHorizontalAlignment = AdorningPanelElement.AdornedHorizontalAlignment
        Me.AdornedVerticalAlignment = AdorningPanelElement.AdornedVerticalAlignment

        Initialize(AdorningElement, AdorningPanelElement)

        AdorningPanelElement.AddBinding(Of AdorningPanel)(Me, "CloseCommand", CalloutContentControl.CloseAdornerCommandProperty, UpdateSourceTrigger.Default, Nothing, Nothing, BindingMode.Default)
    End Sub
    Private Sub Initialize(AdorningElement As FrameworkElement, AdorningPanelElement As FrameworkElement)

        'Add Adorning Control
        m_AdorningElement = New WeakReference(AdorningElement)

        'Make Adorner visible
        m_visuals = New VisualCollection(Me)
        ' The presenter must exist before Content is assigned, because the Content setter writes
        ' straight into it.
        m_ContentPresenter = New ContentPresenter
        m_visuals.Add(m_ContentPresenter)

        'Set content
        Me.Content = AdorningPanelElement
        ' Ties this adorner's Visibility to the target element's Visibility through a binding.
        Me.AddBindingDP(Of FrameworkElement)(AdorningElement, UIElement.VisibilityProperty, UIElement.VisibilityProperty, UpdateSourceTrigger.PropertyChanged, Nothing, Nothing, BindingMode.Default, Nothing)
        ' This DispatcherTimer constructor starts the countdown at once, so a DisplayTime of 5
        ' closes the panel five seconds after construction, not after loading.
        If DisplayTime > 0 Then m_DisplayTimer = New DispatcherTimer(New TimeSpan(0, 0, DisplayTime), DispatcherPriority.Normal, AddressOf DisplayFinished, Dispatcher.CurrentDispatcher)

        'Make focus scope...i.e. control it's own focus
        AdorningPanelElement.SetValue(FocusManager.IsFocusScopeProperty, True)
        ' Left/Top alignment makes the arrange rectangle's X and Y the exact top-left of the
        ' content instead of centering it in the rectangle.
        Me.Content.HorizontalAlignment = HorizontalAlignment.Left
        Me.Content.VerticalAlignment = VerticalAlignment.Top

        m_ContentPresenter.HorizontalAlignment = HorizontalAlignment.Left
        m_ContentPresenter.VerticalAlignment = VerticalAlignment.Top

    End Sub

#End Region

#Region " Accessors "
    '----------------------------------------------------------------------
    'Accessors
    '----------------------------------------------------------------------
    Public ReadOnly Property CloseCommand As ICommand
        Get
            ' A new RelayCommand on each read; executing it runs OnClose, which disposes the
            ' panel.
            Return New ViewModel.RelayCommand(AddressOf OnClose)
        End Get
    End Property
    ''' <summary>
    ''' Vertical gap added in the docked cases of DetermineY; a zero or negative anchor height still
    ''' gives 0.00005.
    ''' </summary>
    Private ReadOnly Property CalloutVerticalOffset As Double
        Get
            If IsCallout Then
                Return Math.Max(CalloutAnchorHeight, 0.0001) / 2
            Else
                Return 0
            End If
        End Get
    End Property
    ''' <summary>
    ''' Space above the target in page units; non-docked modes measure from the element's middle.
    ''' Example: element position Y 100 and height 30 give 100 when docked and 115 otherwise.
    ''' </summary>
    Private ReadOnly Property DistanceAboveElement As Double
        Get
            Select Case ActualAdornedVerticalAlignment
                Case AdornedVerticalAlignments.TopDocked, AdornedVerticalAlignments.BottomDocked
                    DistanceAboveElement = GetAdorningElementPosition.Y

                Case AdornedVerticalAlignments.Top, AdornedVerticalAlignments.Bottom
                    DistanceAboveElement = GetAdorningElementPosition.Y + Math.Max(AdorningElement.ActualHeight, 0.001) / 2
            End Select
        End Get
    End Property
    ''' <summary>
    ''' Continuing that example with ShellHeight 800: docked gives (800 + 30 - 200) / 2 = 315, and
    ''' non-docked gives (800 - 230) / 2 = 285.
    ''' </summary>
    Private ReadOnly Property DistanceBelowElement As Double
        Get
            Select Case ActualAdornedVerticalAlignment
                Case AdornedVerticalAlignments.TopDocked, AdornedVerticalAlignments.BottomDocked
                    DistanceBelowElement = (ShellHeight + Math.Max(AdorningElement.ActualHeight, 0.001) - DistanceAboveElement * 2) / 2

                Case AdornedVerticalAlignments.Top, AdornedVerticalAlignments.Bottom
                    DistanceBelowElement = (ShellHeight - DistanceAboveElement * 2) / 2
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Always 1, since only the ContentPresenter is added to m_visuals.
    ''' </summary>
    Protected Overrides ReadOnly Property VisualChildrenCount As Integer
        Get
            Return Me.m_visuals.Count
        End Get
    End Property
    ''' <summary>
    ''' Lets the flip checks work before the first real measure by using the live desired size.
    ''' </summary>
    Protected ReadOnly Property InitialSize As Size
        Get
            If m_Initialized Then Return m_InitalSize Else Return Me.Content.DesiredSize
        End Get
    End Property
    ''' <summary>
    ''' Width from the target's X to the shell's right edge, floored at 0; shell 1000 and element X
    ''' 150 give 850.
    ''' </summary>
    Protected ReadOnly Property DesiredBottomRightWidth As Double
        Get
            Return Math.Max(Me.ShellWidth - Me.GetAdorningElementPosition.X, 0)

        End Get
    End Property
    ''' <summary>
    ''' Returns Nothing once the content is collected or if it is not a FrameworkElement; the setter
    ''' replaces both the weak reference and the presenter's content.
    ''' </summary>
    Public Property Content As FrameworkElement
        Get
            Return TryCast(m_Content.Target, FrameworkElement)
        End Get
        Set(value As FrameworkElement)
            m_Content = New WeakReference(value)
            m_ContentPresenter.Content = m_Content.Target
        End Set
    End Property
    ''' <summary>
    ''' Nothing when the content is not a callout; SetAnchorPoint dereferences it, so IsCallout True
    ''' requires callout content.
    ''' </summary>
    Public Property ContentAsCallout As CalloutContentControl
        Get
            Return TryCast(Content, CalloutContentControl)
        End Get
        Set(value As CalloutContentControl)
            Content = value
        End Set
    End Property
    Public Property ContentAsAdorningContentPanelControl As AdorningPanelContentControl
        Get
            Return TryCast(Content, AdorningPanelContentControl)
        End Get
        Set(value As AdorningPanelContentControl)
            Content = value
        End Set
    End Property

    ''' <summary>
    ''' Looked up from the page on each read; Dispose removes the adorner from this layer.
    ''' </summary>
    Public ReadOnly Property MyAdornerLayer As AdornerLayer
        Get
            Return AdornerLayer.GetAdornerLayer(AdornedElement)
        End Get
    End Property
    ''' <summary>
    ''' Exposes the base adorned element, the shell page, typed as FrameworkElement.
    ''' </summary>
    Public ReadOnly Property AdornedElement As FrameworkElement
        Get
            Return MyBase.AdornedElement
        End Get
    End Property
    ''' <summary>
    ''' Nothing after the target is collected; CloseOnConditions, MeasureOverride and LayoutUpdated
    ''' dispose in that case.
    ''' </summary>
    Public ReadOnly Property AdorningElement As FrameworkElement
        Get
            Return CType(m_AdorningElement.Target, FrameworkElement)
        End Get
    End Property
    Public ReadOnly Property ShellHeight As Double
        Get
            Return ShellPage.CurrentPage.ActualHeight
        End Get
    End Property
    ''' <summary>
    ''' Floored at 0, whereas ShellHeight is returned unclamped.
    ''' </summary>
    Public ReadOnly Property ShellWidth As Double
        Get
            Return Math.Max(ShellPage.CurrentPage.ActualWidth, 0)
        End Get
    End Property

    ''' <summary>
    ''' Controls the presenter's alignment; Initialize sets it to Top so arrange positions it
    ''' exactly.
    ''' </summary>
    Public Property ContentVerticalAlignment As VerticalAlignment
        Get
            Return m_ContentPresenter.VerticalAlignment
        End Get
        Set(value As VerticalAlignment)
            m_ContentPresenter.VerticalAlignment = value
        End Set
    End Property
    Public Property ContentHorizontalAlignment As HorizontalAlignment
        Get
            Return m_ContentPresenter.HorizontalAlignment
        End Get
        Set(value As HorizontalAlignment)
            m_ContentPresenter.HorizontalAlignment = value
        End Set
    End Property
    Public Property IsCallout As Boolean
        Get
            Return GetValue(IsCalloutProperty)
        End Get
        Set(value As Boolean)
            SetValue(IsCalloutProperty, value)
        End Set
    End Property
    Public Property CalloutAnchorHeight As Double
        Get
            Return GetValue(CalloutAnchorHeightProperty)
        End Get
        Set(value As Double)
            SetValue(CalloutAnchorHeightProperty, value)
        End Set
    End Property
    Public Property DisplayTime As Integer
        Get
            Return GetValue(DisplayTimeProperty)
        End Get
        Set(value As Integer)
            ' Setting 0 or less stops a running timer; a later positive value neither creates nor
            ' restarts one.
            If value <= 0 AndAlso Me.m_DisplayTimer IsNot Nothing Then m_DisplayTimer.Stop()
            SetValue(DisplayTimeProperty, value)
        End Set
    End Property
    Public Property FocusControled As Boolean
        Get
            Return GetValue(FocusControledProperty)
        End Get
        Set(value As Boolean)
            SetValue(FocusControledProperty, value)
        End Set
    End Property
    Public Property AdornedHorizontalAlignment As AdornedHorizontalAlignments
        Get
            Return GetValue(AdornedHorizontalAlignmentProperty)
        End Get
        Set(value As AdornedHorizontalAlignments)
            ' Writing the requested alignment also resets the actual one, undoing any earlier flip
            ' until the next MeasureOverride.
            SetValue(AdornedHorizontalAlignmentProperty, value)
            'Automatically set Actual Alignment to Desired Alignment
            ActualAdornedHorizontalAlignment = value
        End Set
    End Property
    Public Property AdornedVerticalAlignment As AdornedVerticalAlignments
        Get
            Return GetValue(AdornedVerticalAlignmentProperty)
        End Get
        Set(value As AdornedVerticalAlignments)
            SetValue(AdornedVerticalAlignmentProperty, value)
            'Automatically set Actual Alignment to Desired Alignment
            ActualAdornedVerticalAlignment = value
        End Set
    End Property
    Public Property ActualAdornedHorizontalAlignment As AdornedHorizontalAlignments
        Get
            Return CType(GetValue(ActualAdornedHorizontalAlignmentProperty), AdornedHorizontalAlignments)
        End Get
        Set(value As AdornedHorizontalAlignments)
            SetValue(ActualAdornedHorizontalAlignmentProperty, value)
        End Set
    End Property
    Public Property ActualAdornedVerticalAlignment As AdornedVerticalAlignments
        Get
            Return CType(GetValue(ActualAdornedVerticalAlignmentProperty), AdornedVerticalAlignments)
        End Get
        Set(value As AdornedVerticalAlignments)
            SetValue(ActualAdornedVerticalAlignmentProperty, value)
        End Set
    End Property
    Public Property ContextMode As Boolean
        Get
            Return GetValue(ContextModeProperty)
        End Get
        Set(value As Boolean)
            SetValue(ContextModeProperty, value)
        End Set
    End Property
    Public Property PositionX As Double
        Get
            Return GetValue(PositionXProperty)
        End Get
        Set(value As Double)
            SetValue(PositionXProperty, value)
        End Set
    End Property
    Public Property PositionY As Double
        Get
            Return GetValue(PositionYProperty)
        End Get
        Set(value As Double)
            SetValue(PositionYProperty, value)
        End Set
    End Property
    Public Property OffsetX As Double
        Get
            Return GetValue(OffsetXProperty)
        End Get
        Set(value As Double)
            SetValue(OffsetXProperty, value)
        End Set
    End Property
    Public Property OffsetY As Double
        Get
            Return GetValue(OffsetYProperty)
        End Get
        Set(value As Double)
            SetValue(OffsetYProperty, value)
        End Set
    End Property
    Public Property HeightMaximum As Double
        Get
            Return GetValue(HeightMaximumProperty)
        End Get
        Set(value As Double)
            SetValue(HeightMaximumProperty, value)
        End Set
    End Property
    Public Property WidthMaximum As Double
        Get
            Return GetValue(WidthMaximumProperty)
        End Get
        Set(value As Double)
            SetValue(WidthMaximumProperty, value)
        End Set
    End Property
    Public Property HeightMinimum As Double
        Get
            Return GetValue(HeightMinimumProperty)
        End Get
        Set(value As Double)
            SetValue(HeightMinimumProperty, value)
        End Set
    End Property
    Public Property WidthMinimum As Double
        Get
            Return GetValue(WidthMinimumProperty)
        End Get
        Set(value As Double)
            SetValue(WidthMinimumProperty, value)
        End Set
    End Property

#End Region

#Region " Events "
    '----------------------------------------------------------------------
    'Events
    '----------------------------------------------------------------------
    Private Sub OnLoaded(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Loaded

        'Monitor 
        ' Loaded can come more than once, so handlers on the element and the page are taken off
        ' first, and Dispose removes the only copy.
        AdorningElement.RemoveHandler(UIElement.MouseLeaveEvent, New RoutedEventHandler(AddressOf Handles_OnMouseLeave))
        ' Each target-element handler leads to CloseOnConditions, so leaving the element with
        ' mouse or keyboard may close the panel.
        AdorningElement.RemoveHandler(UIElement.LostKeyboardFocusEvent, New RoutedEventHandler(AddressOf Handles_OnLostFocus))
        AdorningElement.AddHandler(UIElement.MouseLeaveEvent, New RoutedEventHandler(AddressOf Handles_OnMouseLeave))
        AdorningElement.AddHandler(UIElement.LostKeyboardFocusEvent, New RoutedEventHandler(AddressOf Handles_OnLostFocus))
        ' MakeWeak wraps the handler with a removal callback so the page event does not keep the
        ' panel alive; Dispose does not unhook it, and the handler stops acting once IsLoaded is
        ' False.
        AddHandler ShellPage.CurrentPage.LayoutUpdated, New EventHandler(AddressOf AdorningElement_LayoutUpdated).MakeWeak(Sub(hndlr) RemoveHandler ShellPage.CurrentPage.LayoutUpdated, hndlr)

        RemoveHandler ShellPage.CurrentPage.PreviewMouseWheel, AddressOf Page_PreviewMouseWheel
        RemoveHandler ShellPage.CurrentPage.PreviewMouseDown, AddressOf Page_PreviewMouseDown
        ' Preview events tunnel from the page, so any click or wheel anywhere, including inside
        ' the panel, runs CloseOnConditions; it keeps the panel while the mouse is over it.
        AddHandler ShellPage.CurrentPage.PreviewMouseWheel, AddressOf Page_PreviewMouseWheel
        AddHandler ShellPage.CurrentPage.PreviewMouseDown, AddressOf Page_PreviewMouseDown

        'Monitor Adorner 
        AddHandler Me.MouseLeave, AddressOf Handles_OnMouseLeave
        ' The panel's own MouseLeave and LostFocus run the same check, so moving from the element
        ' into the panel keeps it open.
        Me.AddHandler(UIElement.LostFocusEvent, New RoutedEventHandler(AddressOf Handles_OnLostFocus))
    End Sub
    Private Sub Page_PreviewMouseWheel(sender As Object, e As System.Windows.Input.MouseWheelEventArgs)
        CloseOnConditions()
    End Sub
    Private Sub Page_PreviewMouseDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        CloseOnConditions()
    End Sub
    ''' <summary>
    ''' Runs after every page layout pass: while the target has the mouse or focus it re-measures
    ''' the panel to follow the element; otherwise it tests whether to close.
    ''' </summary>
    Private Sub AdorningElement_LayoutUpdated(ByVal sender As Object, ByVal e As EventArgs)


        ' After Dispose removes the adorner from its layer it is no longer loaded, so the weakly
        ' held handler does nothing.
        If Not Me.IsLoaded Then Exit Sub 'Stop monitoring

        If sender Is Nothing Then Exit Sub
        If AdorningElement Is Nothing Then
            Dispose()
            Exit Sub
        End If

        'Focus checks should be done here for best success
        If (AdorningElement.IsKeyboardFocusWithin Or AdorningElement.IsMouseOver) Then
            Me.InvalidateMeasure()
            Exit Sub
        End If
        CloseOnConditions()

    End Sub
    ''' <summary>
    ''' One-shot: the tick stops the timer and closes the panel.
    ''' </summary>
    Private Sub DisplayFinished(Sender As Object, e As EventArgs)

        'Stop the timer
        m_DisplayTimer.Stop()
        Dispose()

    End Sub
    Private Sub Handles_OnMouseLeave(sender As Object, e As RoutedEventArgs)
        CloseOnConditions()
    End Sub
    Private Sub Handles_OnLostFocus(sender As Object, e As RoutedEventArgs)
        CloseOnConditions()
    End Sub
#End Region

#Region " Positioning Methods "

    ''' <summary>
    ''' Returns the whole constraint so the adorner claims all available space; the real size is
    ''' applied in ArrangeOverride.
    ''' </summary>
    Protected Overrides Function MeasureOverride(ByVal constraint As Size) As Size

        'This is called when the Layout is updated AND InvalidateMeasure is called

        If AdorningElement Is Nothing Then
            Dispose()
            Return constraint
        End If
        If AdorningElement.IsLoaded = False Then Dispose()

        Try

            'Set Actual alignment to DependencyProperty
            ActualAdornedHorizontalAlignment = Me.AdornedHorizontalAlignment
            ActualAdornedVerticalAlignment = Me.AdornedVerticalAlignment
            'Set Actual alignment according to screen position
            Me.m_ContentPresenter.InvalidateMeasure()
            Me.Content.InvalidateMeasure()
            Me.Content.MeasureMax()
            Me.m_ContentPresenter.MeasureMax()

            'Testing initalsize
            If m_Initialized = False And Content.DesiredSize.Width > 0 And Content.DesiredSize.Height > 0 And Content.DesiredSize.Height.IsRealNumber And Content.DesiredSize.Width.IsRealNumber Then
                m_Initialized = True
                m_InitalSize = New Size(Content.DesiredSize.Width, Content.DesiredSize.Height)
            End If

            SetActualAlignment()

        Catch ex As Exception
            Throw ex
        End Try
        Return constraint
    End Function

    ''' <summary>
    ''' Position comes from the actual alignments, size from the content's desired size capped to
    ''' the shell and then to the limits; presenter and content are arranged into the same
    ''' rectangle.
    ''' </summary>
    Protected Overrides Function ArrangeOverride(ByVal finalSize As Size) As Size

        'This is called when the Layout is updated AND InvalidateMeasure is called

        Dim FinalPosition As New Point(Me.PositionX, Me.PositionY)
        FinalPosition.X = DetermineX()
        FinalPosition.Y = DetermineY()

        Dim PanelSize As New Size
        PanelSize.Width = DetermineWidth()
        PanelSize.Height = DetermineHeight()
        EnsureSizeConstraints(PanelSize)

        ' Offset of the target from the panel's left edge; element X 100 and panel X 60 give 40
        ' for the anchor.
        If Me.IsCallout Then SetAnchorPoint(Me.GetAdorningElementPosition.X - FinalPosition.X)

        ' Sizing the adorner itself keeps its bounds equal to the arranged panel.
        Me.Height = PanelSize.Height
        Me.Width = PanelSize.Width

        Me.m_ContentPresenter.InvalidateMeasure()
        Me.Content.InvalidateMeasure()
        Me.Content.MeasureMax()
        Me.m_ContentPresenter.MeasureMax()

        m_ContentPresenter.Arrange(New Rect(FinalPosition.X, FinalPosition.Y, PanelSize.Width, PanelSize.Height))   'Changes where anchor point will draw crosshirs
        Content.Arrange(New Rect(FinalPosition.X, FinalPosition.Y, PanelSize.Width, PanelSize.Height))   'Changes where anchor point will draw crosshirs

        Return Me.Content.DesiredSize
    End Function
    Protected Overrides Function GetVisualChild(ByVal index As Integer) As Visual
        Return Me.m_visuals(index)
    End Function
    ''' <summary>
    ''' Caps content height at the shell; content 900 on an 800 shell gives 800. DetermineY also
    ''' uses it to centre in the Bottom and TopDocked modes.
    ''' </summary>
    Function DetermineHeight() As Double

        Return Math.Min(Me.Content.DesiredSize.Height, ShellHeight)

    End Function
    Private Function DetermineWidth() As Double

        Dim returnValue As Double = 0

        returnValue = Math.Min(Me.Content.DesiredSize.Width, ShellWidth)

        Return returnValue


    End Function
    ''' <summary>
    ''' Maximums run before minimums, so a minimum wins when they conflict: max 200, min 300 turns
    ''' 250 into 200 and then 300. NaN skips a limit.
    ''' </summary>
    Private Sub EnsureSizeConstraints(ByRef DesiredSize As Size)

        If Not Double.IsNaN(Me.HeightMaximum) And DesiredSize.Height > Me.HeightMaximum Then DesiredSize.Height = HeightMaximum
        If Not Double.IsNaN(Me.WidthMaximum) And DesiredSize.Width > Me.WidthMaximum Then DesiredSize.Width = WidthMaximum
        If Not Double.IsNaN(Me.HeightMinimum) And DesiredSize.Height < Me.HeightMinimum Then DesiredSize.Height = HeightMinimum
        If Not Double.IsNaN(Me.WidthMinimum) And DesiredSize.Width < Me.WidthMinimum Then DesiredSize.Width = WidthMinimum

    End Sub
    ''' <summary>
    ''' Each case takes the smaller of a shell-based limit and an element-based position, floored at
    ''' 0. LeftDocked with shell 1000, content 300 and element X 400 gives min(350, 400) = 350; Left
    ''' halves the content width first, giving a limit of 425.
    ''' </summary>
    Private Function DetermineX() As Double

        'Determine target X
        Dim returnValue As Double = 0
        Select Case ActualAdornedHorizontalAlignment
            Case AdornedHorizontalAlignments.LeftDocked
                returnValue = Math.Max(Math.Min((Me.ShellWidth - Me.Content.DesiredSize.Width) / 2, Me.GetAdorningElementPosition.X), 0)
            Case AdornedHorizontalAlignments.Left
                returnValue = Math.Max(Math.Min((Me.ShellWidth - Me.Content.DesiredSize.Width / 2) / 2, Me.GetAdorningElementPosition.X), 0)
            Case AdornedHorizontalAlignments.Right
                returnValue = Math.Max(Math.Min((Me.ShellWidth - Me.Content.DesiredSize.Width) / 2, Me.GetAdorningElementPosition.X + Math.Max(Me.AdorningElement.ActualWidth, 0.0001) / 2 - Me.Content.DesiredSize.Width / 2), 0)
            Case AdornedHorizontalAlignments.RightDocked
                returnValue = Math.Max(Math.Min((Me.ShellWidth - Me.Content.DesiredSize.Width) / 2, Me.GetAdorningElementPosition.X + Math.Max(Me.AdorningElement.ActualWidth, 0.0001) / 2), 0)
        End Select

        'Add Offset
        Return returnValue + Me.OffsetX

    End Function
    ''' <summary>
    ''' TopDocked can go negative: element Y 100 with height 200 and gap 5 gives 100 - 105 = -5;
    ''' nothing clamps Y.
    ''' </summary>
    Private Function DetermineY() As Double

        Dim returnValue As Double = 0
        Dim AdorningElementTopPosition As Double = Me.GetAdorningElementPosition.Y

        'Determine target Y
        Select Case ActualAdornedVerticalAlignment
            Case AdornedVerticalAlignments.BottomDocked
                returnValue = AdorningElementTopPosition + Me.AdorningElement.ActualHeight / 2 + Me.CalloutVerticalOffset
            Case AdornedVerticalAlignments.Bottom
                returnValue = AdorningElementTopPosition + Math.Max(Me.AdorningElement.ActualHeight, 0.0001) / 2 - Me.DetermineHeight() / 2

            Case AdornedVerticalAlignments.Top
                returnValue = AdorningElementTopPosition

            Case AdornedVerticalAlignments.TopDocked
                returnValue = AdorningElementTopPosition - (DetermineHeight() / 2 + Me.CalloutVerticalOffset)

        End Select

        'Add Offset
        Return returnValue + Me.OffsetY

    End Function
    ''' <summary>
    ''' Docked modes flip to the opposite docked mode and the others to their non-docked opposite,
    ''' judged against InitialSize.
    ''' </summary>
    Sub SetActualAlignment()

        Select Case AdornedVerticalAlignment
            Case AdornedVerticalAlignments.BottomDocked
                If CheckSpaceBelow() Then ActualAdornedVerticalAlignment = AdornedVerticalAlignments.BottomDocked Else ActualAdornedVerticalAlignment = AdornedVerticalAlignments.TopDocked
            Case AdornedVerticalAlignments.Bottom
                If CheckSpaceBelow() Then ActualAdornedVerticalAlignment = AdornedVerticalAlignments.Bottom Else ActualAdornedVerticalAlignment = AdornedVerticalAlignments.Top
            Case AdornedVerticalAlignments.TopDocked
                If CheckSpaceAbove() Then ActualAdornedVerticalAlignment = AdornedVerticalAlignments.TopDocked Else ActualAdornedVerticalAlignment = AdornedVerticalAlignments.BottomDocked
            Case AdornedVerticalAlignments.Top
                If CheckSpaceAbove() Then ActualAdornedVerticalAlignment = AdornedVerticalAlignments.Top Else ActualAdornedVerticalAlignment = AdornedVerticalAlignments.Bottom
        End Select
    End Sub
    ''' <summary>
    ''' Refuses below only when the initial height does not fit below and there is more room above.
    ''' Example: height 400, below 315, above 100 stays below, because above is not larger.
    ''' </summary>
    Function CheckSpaceBelow() As Boolean
        Dim DistanceBelow As Double = DistanceBelowElement

        If InitialSize.Height > DistanceBelow And DistanceAboveElement > DistanceBelow Then
            Return False
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' The mirror test: moves below only when the panel does not fit above and there is more room
    ''' below.
    ''' </summary>
    Function CheckSpaceAbove() As Boolean
        Dim DistanceAbove As Double = DistanceAboveElement

        If InitialSize.Height > DistanceAbove And DistanceAbove < DistanceBelowElement Then
            Return False
        Else
            Return True
        End If
    End Function
    Function GetAdorningElementPosition() As Point
        Try

            Dim AdorningElementPosition As New Point(0, 0)
            ' Maps the target's top-left through screen coordinates into page coordinates;
            ' PointToScreen throws when the element has no presentation source, which reaches the
            ' Catch.
            AdorningElementPosition = AdornedElement.PointFromScreen(AdorningElement.PointToScreen(New Point(0, 0)))
            ' Halves both coordinates, and a zero becomes 0.01 first; page point (0, 200) gives
            ' (0.005, 100). DetermineX, DetermineY and the distance properties all read these
            ' halved values.
            AdorningElementPosition = New Point(CDbl(IIf(AdorningElementPosition.X = 0, 0.01, AdorningElementPosition.X)) / 2, CDbl(IIf(AdorningElementPosition.Y = 0, 0.01, AdorningElementPosition.Y)) / 2)
            Return AdorningElementPosition

        Catch
            ' After disposing, the function falls through and returns a default Point of (0, 0).
            Dispose()
        End Try

    End Function
    ''' <summary>
    ''' Docked modes use the offset as a fraction of half the content width; 40 with width 200 gives
    ''' 0.4, and an offset of exactly 0 gives 0.02. Non-docked modes only set the arrow direction
    ''' and defer to SetAnchorHorizontalPosition.
    ''' </summary>
    Public Sub SetAnchorPoint(LeftPosition As Double)

        Select Case ActualAdornedVerticalAlignment
            Case AdornedVerticalAlignments.BottomDocked
                'Top Arrow      - if the Panel is above the host Element
                If ContentAsCallout.IsDropStyle = False Then ContentAsCallout.IsDropStyle = True
                If LeftPosition = 0 Then
                    ContentAsCallout.AncorHorizontalPosition = 0.02
                Else
                    ContentAsCallout.AncorHorizontalPosition = LeftPosition / (Content.DesiredSize.Width / 2)
                End If
            Case AdornedVerticalAlignments.Bottom
                'Top Arrow      - if the Adorning Grid is top aligned and the event control is above the Panel
                If ContentAsCallout.IsDropStyle = False Then ContentAsCallout.IsDropStyle = True
                SetAnchorHorizontalPosition(0)
            Case AdornedVerticalAlignments.TopDocked
                If ContentAsCallout.IsDropStyle Then ContentAsCallout.IsDropStyle = False
                If LeftPosition = 0 Then
                    ContentAsCallout.AncorHorizontalPosition = 0.02
                Else
                    ContentAsCallout.AncorHorizontalPosition = LeftPosition / (Content.DesiredSize.Width / 2)
                End If
            Case AdornedVerticalAlignments.Top
                If ContentAsCallout.IsDropStyle Then ContentAsCallout.IsDropStyle = False
                SetAnchorHorizontalPosition(0)
        End Select

    End Sub
    ''' <summary>
    ''' Both callers pass 0, so LeftDocked sets 0.02 and every other horizontal alignment leaves the
    ''' anchor as it was.
    ''' </summary>
    Private Sub SetAnchorHorizontalPosition(LeftPosition As Double)

        'This property is not supported in the Bottom and Top Alignments and is solely hanled by the SetAnchorPoint function which is called during ArrangeOverride

        Select Case ActualAdornedHorizontalAlignment
            Case AdornedHorizontalAlignments.LeftDocked
                If LeftPosition = 0 Then
                    ContentAsCallout.AncorHorizontalPosition = 0.02
                Else
                    ContentAsCallout.AncorHorizontalPosition = LeftPosition / Content.DesiredSize.Width
                End If
            Case AdornedHorizontalAlignments.RightDocked
        End Select
    End Sub

    ''' <summary>
    ''' The command parameter is ignored; any execution closes the panel.
    ''' </summary>
    Public Sub OnClose(ByVal value As Object)
        Dispose()
    End Sub

#End Region

    ''' <summary>
    ''' Closes when ContextMode is off, the mouse is over neither the panel nor the target, and
    ''' either focus is not tracked or neither of them has keyboard focus.
    ''' </summary>
    Public Sub CloseOnConditions()

        'Close Event
        If AdorningElement Is Nothing Then
            Dispose()
            Exit Sub
        End If

        If Me.ContextMode = False Then
            If Me.IsMouseOver = False AndAlso AdorningElement.IsMouseOver = False Then
                If FocusControled = False OrElse (AdorningElement.IsKeyboardFocusWithin = False AndAlso Me.IsKeyboardFocusWithin = False) Then
                    Dispose()
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' The removals run only when disposing is True; the public Dispose always passes True.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(disposing As Boolean)

        'Note:  This will only dispose if called explicitly
        If Not disposedValue Then
            If disposing Then
                'Remove from form
                If Me.MyAdornerLayer IsNot Nothing Then Me.MyAdornerLayer.Remove(Me)
                If AdorningElement IsNot Nothing Then
                    AdorningElement.RemoveHandler(UIElement.MouseLeaveEvent, New RoutedEventHandler(AddressOf Handles_OnMouseLeave))
                    AdorningElement.RemoveHandler(UIElement.LostKeyboardFocusEvent, New RoutedEventHandler(AddressOf Handles_OnLostFocus))
                End If
                ' Matches the handlers added in OnLoaded; the MakeWeak LayoutUpdated subscription
                ' is left to the IsLoaded check.
                RemoveHandler ShellPage.CurrentPage.PreviewMouseWheel, AddressOf Page_PreviewMouseWheel
                RemoveHandler ShellPage.CurrentPage.PreviewMouseDown, AddressOf Page_PreviewMouseDown
            End If
            MyBase.Finalize()
            Finalize()
            ParentLayoutInvalidated(Me)

        End If
        ' Set on every call, so repeated closes from timer, command and events do nothing after
        ' the first.
        disposedValue = True

    End Sub
    ''' <summary>
    ''' Each close path in the class ends here.
    ''' </summary>
    Public Overloads Sub Dispose() Implements IDisposable.Dispose

        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        System.GC.SuppressFinalize(Me)

    End Sub

End Class
