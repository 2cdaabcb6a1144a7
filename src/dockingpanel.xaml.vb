' Extends an Expander into a side panel that can be pinned open. A toggle button, captured when it
' loads, controls docking. Checking it sets MinWidth to ExpandedWidth and raises the bubbling Dock
' routed event; unchecking it resets MinWidth to zero and raises UnDock. When the mouse leaves, a
' one-shot 0.8 second DispatcherTimer waits; if the pointer is still outside, it sets the
' expander's IsExpanded to the toggle's checked state. A docked panel therefore stays open and an
' undocked one collapses.
Imports System.Windows

Public Class DockingPanel
	Inherits System.Windows.Controls.Expander
	Private m_MouseDelayTimer As Threading.DispatcherTimer
	Private m_NavBarButton As System.Windows.Shapes.Path
	Private m_DockButton As System.Windows.Controls.Primitives.ToggleButton
	Private m_ExpandAnimationInProgress As Boolean = False
	Private m_ContractAnimationInProgress As Boolean = False
	''' <summary>
	''' The default is Double.Epsilon rather than zero, so docking with the default sets MinWidth to
	''' that tiny positive value and imposes no real minimum.
	''' </summary>
	Public Shared ReadOnly ExpandedWidthProperty As DependencyProperty = DependencyProperty.Register("ExpandedWidth", GetType(Double), GetType(DockingPanel), New FrameworkPropertyMetadata(Double.Epsilon, FrameworkPropertyMetadataOptions.AffectsRender, New PropertyChangedCallback(AddressOf OnExpandedWidthPropertyChanged)))

	Public Property ExpandedWidth() As Double
		Get
			Return DirectCast(GetValue(ExpandedWidthProperty), Double)
		End Get
		Set(ByVal value As Double)
			SetValue(ExpandedWidthProperty, value)
		End Set
	End Property

	Private Shared Sub OnExpandedWidthPropertyChanged(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
		CType(o, DockingPanel).OnExpandedWidthPropertyChanged(e)
	End Sub
	Protected Overridable Sub OnExpandedWidthPropertyChanged(ByVal e As DependencyPropertyChangedEventArgs)

		If DirectCast(e.NewValue, Double) = 0 Then
		Else
		End If
	End Sub

	Public Shared ReadOnly UnExpandedWidthProperty As DependencyProperty = DependencyProperty.Register("UnExpandedWidth", GetType(Double), GetType(DockingPanel), New FrameworkPropertyMetadata(Double.Epsilon, FrameworkPropertyMetadataOptions.AffectsRender, New PropertyChangedCallback(AddressOf OnUnExpandedWidthPropertyChanged)))

	Public Property UnExpandedWidth() As Double
		Get
			Return DirectCast(GetValue(UnExpandedWidthProperty), Double)
		End Get
		Set(ByVal value As Double)
			SetValue(UnExpandedWidthProperty, value)
		End Set
	End Property

	Private Shared Sub OnUnExpandedWidthPropertyChanged(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
		CType(o, DockingPanel).OnUnExpandedWidthPropertyChanged(e)
	End Sub
	Protected Overridable Sub OnUnExpandedWidthPropertyChanged(ByVal e As DependencyPropertyChangedEventArgs)

		If DirectCast(e.NewValue, Double) = 0 Then
		Else
		End If
	End Sub

	'Declare the routed event DockedEvent
	Public Shared ReadOnly DockedEvent As RoutedEvent = EventManager.RegisterRoutedEvent("Dock", RoutingStrategy.Bubble, GetType(RoutedEventHandler), GetType(DockingPanel))

	' Provide CLR accessors for the event 
	Public Custom Event Dock As RoutedEventHandler

		AddHandler(ByVal value As RoutedEventHandler)
			' Handlers are stored as routed-event handlers, so they also receive Dock events
			' bubbling up from nested DockingPanels.
			Me.AddHandler(DockedEvent, value)
		End AddHandler
		RemoveHandler(ByVal value As RoutedEventHandler)
			Me.RemoveHandler(DockedEvent, value)
		End RemoveHandler

		RaiseEvent(ByVal sender As Object, ByVal e As RoutedEventArgs)
			' The sender argument is ignored; the routed event's source comes from e.
			Me.RaiseEvent(e)
		End RaiseEvent
	End Event

	'Declare the routed event UnDock
	Public Shared ReadOnly UnDockEvent As RoutedEvent = EventManager.RegisterRoutedEvent("UnDock", RoutingStrategy.Bubble, GetType(RoutedEventHandler), GetType(DockingPanel))

	' Provide CLR accessors for the event 
	Public Custom Event UnDock As RoutedEventHandler

		AddHandler(ByVal value As RoutedEventHandler)
			Me.AddHandler(UnDockEvent, value)
		End AddHandler
		RemoveHandler(ByVal value As RoutedEventHandler)
			Me.RemoveHandler(UnDockEvent, value)
		End RemoveHandler

		RaiseEvent(ByVal sender As Object, ByVal e As RoutedEventArgs)
			Me.RaiseEvent(e)
		End RaiseEvent
	End Event


	Private Sub DockingToggleButton_Checked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
		Dim newEventArgs As RoutedEventArgs = New RoutedEventArgs(DockedEvent)
		' MinWidth is set before the event is raised, so handlers already see the docked width.
		Me.MinWidth = Me.ExpandedWidth
		Me.RaiseEvent(newEventArgs)
	End Sub

	Private Sub DockingToggleButton_Unchecked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
		Dim newEventArgs As RoutedEventArgs = New RoutedEventArgs(UnDockEvent)
		' 0D is a Decimal literal widened to a Double zero, which removes the minimum width set
		' when docking.
		Me.MinWidth = 0D
		Me.RaiseEvent(newEventArgs)
	End Sub

	Private Sub NavpanelExpandAnimationCompleted(ByVal sender As Object, ByVal e As EventArgs)
		m_ExpandAnimationInProgress = False
		If Not Me.IsMouseOver Then
			' Passes Nothing as the mouse arguments, which the leave handler never reads. This
			' starts the collapse delay when the pointer left while the expand animation was
			' running.
			NavBarGrid_MouseLeave(sender, Nothing)
		End If
	End Sub

	Private Sub NavBarGrid_MouseLeave(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)
		' Discarding the pending timer restarts the delay instead of stacking ticks: leaving at 0
		' s and again at 0.5 s gives a single tick at about 1.3 s.
		If m_MouseDelayTimer IsNot Nothing Then
			m_MouseDelayTimer.Stop()
			RemoveHandler m_MouseDelayTimer.Tick, AddressOf Me.MouseLeaveDelay
			m_MouseDelayTimer = Nothing
		End If

		If m_DockButton IsNot Nothing Then
			' An indeterminate toggle (IsChecked is Nothing) starts no timer and leaves the panel
			' as it is.
			If m_DockButton.IsChecked.HasValue() Then
				m_MouseDelayTimer = New Threading.DispatcherTimer()
				m_MouseDelayTimer.Interval = TimeSpan.FromSeconds(0.8)
				AddHandler m_MouseDelayTimer.Tick, AddressOf Me.MouseLeaveDelay
				m_MouseDelayTimer.Start()
			End If
		End If
	End Sub

	Private Sub MouseLeaveDelay(ByVal sender As Object, ByVal e As EventArgs)
		' The timer stops and detaches itself on its first tick, so each leave leads to at most
		' one check.
		If m_MouseDelayTimer IsNot Nothing Then
			m_MouseDelayTimer.Stop()
			RemoveHandler m_MouseDelayTimer.Tick, AddressOf Me.MouseLeaveDelay
			m_MouseDelayTimer = Nothing
		End If
		' If the pointer came back during the delay, the panel is left unchanged.
		If Not Me.IsMouseOver Then
			If m_DockButton IsNot Nothing Then
				If m_DockButton.IsChecked.HasValue() Then
					Me.DockingPanelExpander.IsExpanded = m_DockButton.IsChecked.Value
				End If
			End If
		End If
	End Sub

	Private Sub NavBarButton_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
		' This implicit cast needs Option Strict off and throws if the sender is not a Path.
		m_NavBarButton = sender
	End Sub

	Private Sub DockingPanel_IsVisibleChanged(ByVal sender As Object, ByVal e As System.Windows.DependencyPropertyChangedEventArgs)
		' The check compares Visibility to Collapsed, so becoming Hidden, or being hidden through
		' an ancestor, leaves the toggle checked.
		If Me.Visibility = Windows.Visibility.Collapsed Then
			If m_DockButton IsNot Nothing Then
				m_DockButton.IsChecked = False
			End If
		End If
	End Sub

	Private Sub DockingToggleButton_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
		m_DockButton = sender
	End Sub

End Class
