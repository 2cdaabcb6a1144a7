' Supplies attached properties that XAML sets on WPF elements to steer keyboard focus, run a
' default command on Enter, trim and auto-advance text boxes, and raise focused elements in
' z-order. Each property's change callback attaches or detaches shared static handlers on the
' element. As a result, state lives in the elements' property values plus a few shared fields: a
' reentrancy manager and the time of the last Enter-triggered command. The enhanced focus scope
' works in layers. IsEnhancedFocusScope marks a container and sets the inherited
' IsInEnhancedFocusScope, which gives each descendant a GotKeyboardFocus handler that records the
' focused element in every enclosing scope. When focus leaves the scope, its focus-within handler
' cycles focus back through that recorded element.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Shapes

Public Class FocusHelper

    ''' <summary>
    ''' Shared by every element and by both default command handlers, which all check and release
    ''' the same EnhancedFocusScope_MoveFocus key through it.
    ''' </summary>
    Private Shared m_ReentranceyManager As New Tormevo.Framework.ReentrancyManager(Of MonitorType)
    ''' <summary>
    ''' The only key passed to the reentrancy manager in this class; stored as a Byte.
    ''' </summary>
    Private Enum MonitorType As Byte
        EnhancedFocusScope_MoveFocus = 0
    End Enum


#Region "Dependency Properties"

    ''' <summary>
    ''' When True, the element takes keyboard focus on Loaded, or, inside a PopupContainer, each
    ''' time it becomes visible.
    ''' </summary>
    Public Shared ReadOnly IsDefaultFocusedElementProperty As DependencyProperty = _
            DependencyProperty.RegisterAttached("IsDefaultFocusedElement", _
                                                GetType(Boolean), GetType(FocusHelper), _
                                                New UIPropertyMetadata(False, AddressOf FocusedElementChanged))
    ''' <summary>
    ''' One-shot trigger: setting True focuses the element, and the callback resets it to False, so
    ''' the next True counts as a change again.
    ''' </summary>
    Public Shared ReadOnly GiveFocusProperty As DependencyProperty = _
                DependencyProperty.RegisterAttached("GiveFocus", _
                                                GetType(Boolean), GetType(FocusHelper), _
                                                New UIPropertyMetadata(False, AddressOf GiveFocusChanged))
    ''' <summary>
    ''' Any change of this value attaches the PreviewKeyUp handler that moves focus on once a
    ''' TextBox reaches MaxLength.
    ''' </summary>
    Public Shared ReadOnly CheckValueOnFocusProperty As DependencyProperty = _
           DependencyProperty.RegisterAttached("CheckValueOnFocus", _
                                               GetType(Boolean), GetType(FocusHelper), _
                                               New UIPropertyMetadata(False, AddressOf CheckValueOnFocusChanged))

    'Dependency Property for VC
    Public Shared ReadOnly DefaultCommandProperty As DependencyProperty = _
      DependencyProperty.RegisterAttached("DefaultCommand", _
                                          GetType(ICommand), GetType(FocusHelper), _
                                          New UIPropertyMetadata(Nothing, AddressOf OnDefaultCommandChanged))
    ''' <summary>
    ''' Kept in a shared field so every RemoveHandler/AddHandler pair on the routed PreviewKeyDown
    ''' event passes the same delegate instance, which keeps at most one registration per element.
    ''' </summary>
    Private Shared m_DefaultCommandPreviewKeyDown As KeyEventHandler = New KeyEventHandler(AddressOf OnDefaultCommandPreviewKeyDown)

    ''' <summary>
    ''' Time of the last command run through the access key path; it starts at the moment the class
    ''' is first used, and the one-second gap there is measured from it.
    ''' </summary>
    Private Shared Property LastDefaultCommandExecuteTime As Date = Now

    ''' <summary>
    ''' On a TextBox, True attaches a KeyUp handler that trims spaces each time Space is released.
    ''' </summary>
    Public Shared ReadOnly TrimSpacesInTextboxProperty As DependencyProperty = _
        DependencyProperty.RegisterAttached("TrimSpacesInTextbox", _
                                            GetType(Boolean), GetType(FocusHelper), _
                                            New UIPropertyMetadata(False, AddressOf OnTrimSpacesInTextboxChanged))

    ''' <summary>
    ''' On a TextBox, moves focus to the next element when a qualifying key is released and the text
    ''' has reached MaxLength.
    ''' </summary>
    Public Shared ReadOnly AutoNavigateWhenFullProperty As DependencyProperty = _
        DependencyProperty.RegisterAttached("AutoNavigateWhenFull", _
                                            GetType(Boolean), GetType(FocusHelper), _
                                            New UIPropertyMetadata(False, AddressOf OnAutoNavigateWhenFullChanged))

    ''' <summary>
    ''' Like AutoNavigateWhenFull, but focus only moves when the full text holds no space; while
    ''' this is True, the plain AutoNavigateWhenFull handler does nothing.
    ''' </summary>
    Public Shared ReadOnly AutoNavigateWhenFullIgnoreSpacesProperty As DependencyProperty = _
        DependencyProperty.RegisterAttached("AutoNavigateWhenFullIgnoreSpaces", _
                                            GetType(Boolean), GetType(FocusHelper), _
                                            New UIPropertyMetadata(False, AddressOf OnAutoNavigateWhenFullIgnoreSpacesChanged))

    'Dependency Property for Topmost Elment
    Public Shared ReadOnly TopMostWhenInKeyboardFocusProperty As DependencyProperty =
            DependencyProperty.RegisterAttached("TopMostWhenInKeyboardFocus",
                                                GetType(Boolean), GetType(FocusHelper),
                                                New UIPropertyMetadata(False, AddressOf OnTopMostWhenInKeyboardFocusChanged))

    'Dependency Property for topmostelement
    Public Shared ReadOnly TopmostElementProperty As DependencyProperty =
            DependencyProperty.RegisterAttached("TopmostElement",
                                                GetType(Boolean), GetType(FocusHelper),
                                                New UIPropertyMetadata(False, AddressOf OnTopmostElementChanged))

    ''' <summary>
    ''' Holds the ZIndex to restore when TopmostElement turns False; it is nullable so
    ''' OnTopmostElementChanged can tell when nothing has been saved yet.
    ''' </summary>
    Public Shared ReadOnly DefaultZIndexProperty As DependencyProperty =
            DependencyProperty.RegisterAttached("DefaultZIndex",
                                                GetType(Integer?), GetType(FocusHelper),
                                                New UIPropertyMetadata(Nothing, AddressOf OnDefaultZIndexChanged))


    ''' <summary>
    ''' Has no change callback; this class only stores and returns the element.
    ''' </summary>
    Public Shared ReadOnly DependentElementProperty As DependencyProperty =
            DependencyProperty.RegisterAttached("DependentElement",
                                                GetType(UIElement), GetType(FocusHelper))


    'Enhanced FocusScope
    Public Shared ReadOnly IsEnhancedFocusScopeProperty As DependencyProperty =
    DependencyProperty.RegisterAttached("IsEnhancedFocusScope",
                                        GetType(Boolean), GetType(FocusHelper),
                                        New UIPropertyMetadata(False, AddressOf OnIsEnhancedFocusScopeChanged))

    ''' <summary>
    ''' Bound to a ContentPresenter's own Content while the presenter passes the enhanced focus scope
    ''' on, so content that arrives later gets the flag as well.
    ''' </summary>
    Private Shared ReadOnly EnhancedFocusScopeContentProperty As DependencyProperty =
    DependencyProperty.RegisterAttached("EnhancedFocusScopeContent",
                                        GetType(Object), GetType(FocusHelper),
                                        New UIPropertyMetadata(Nothing, AddressOf OnContentPresenterContentChanged))
    ''' <summary>
    ''' Inherits down the element tree, so setting it on a scope sets it on every descendant, and
    ''' each descendant's callback then hooks GotKeyboardFocus.
    ''' </summary>
    Public Shared ReadOnly IsInEnhancedFocusScopeProperty As DependencyProperty =
    DependencyProperty.RegisterAttached("IsInEnhancedFocusScope",
                                         GetType(Boolean), GetType(FocusHelper),
                                         New FrameworkPropertyMetadata(False, FrameworkPropertyMetadataOptions.Inherits,
                                                               AddressOf OnIsInEnhancedFocusScopeChanged))

    'Propery used for SelectedItemWhenFocused
    Public Shared ReadOnly GiveKeyboardFocusToSelectedItemProperty As DependencyProperty =
        DependencyProperty.RegisterAttached("GiveKeyboardFocusToSelectedItem",
                                            GetType(Boolean), GetType(FocusHelper),
                                            New UIPropertyMetadata(False, AddressOf OnGiveKeyboardFocusToSelectedItemChanged))

    ''' <summary>
    ''' When True, SetFocusToFirstFocusableEnabledElement is called on the element each time it
    ''' loads.
    ''' </summary>
    Public Shared ReadOnly SetFocusToFirstChildProperty As DependencyProperty =
        DependencyProperty.RegisterAttached("SetFocusToFirstChild",
                                            GetType(Boolean), GetType(FocusHelper),
                                            New UIPropertyMetadata(False, AddressOf OnSetFocusToFirstChildChanged))


#End Region

#Region "FocusedElement functions and methods"

    Public Shared Function GetIsDefaultFocusedElement(ByVal source As DependencyObject) As Boolean
        Return DirectCast(source.GetValue(IsDefaultFocusedElementProperty), Boolean)
    End Function

    Public Shared Sub SetIsDefaultFocusedElement(ByVal source As DependencyObject, ByVal value As Boolean)
        source.SetValue(IsDefaultFocusedElementProperty, value)
    End Sub

    ''' <summary>
    ''' RemoveHandler matches delegates by method, so passing a fresh delegate still detaches the
    ''' one added earlier; elements that are not FrameworkElements are ignored.
    ''' </summary>
    Public Shared Sub FocusedElementChanged(ByVal sender As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim element As FrameworkElement = TryCast(sender, FrameworkElement)
        If element Is Nothing Then Return


        If CBool(e.NewValue) Then
            AddHandler element.Loaded, New RoutedEventHandler(AddressOf OnElementLoaded)
        Else
            RemoveHandler element.Loaded, New RoutedEventHandler(AddressOf OnElementLoaded)
        End If
    End Sub

    ''' <summary>
    ''' Runs on every Loaded while the property is True, except under a PopupContainer, where it
    ''' swaps itself for a visibility handler.
    ''' </summary>
    Private Shared Sub OnElementLoaded(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim element As FrameworkElement = TryCast(sender, FrameworkElement)
        If element Is Nothing Then Return

        ' Content of a PopupContainer is handled through IsVisibleChanged instead, so focus is
        ' taken when it becomes visible rather than at load.
        Dim parentPopup As PopupContainer = FindLogicalParent(Of PopupContainer)(element)

        If parentPopup IsNot Nothing Then
            ' Loaded is dropped for good here; removing before adding keeps a single
            ' IsVisibleChanged registration if this runs twice.
            RemoveHandler element.Loaded, AddressOf OnElementLoaded
            RemoveHandler element.IsVisibleChanged, AddressOf OnElementIsVisibleChanged
            AddHandler element.IsVisibleChanged, AddressOf OnElementIsVisibleChanged
        Else
            ' Outside a popup, focus is taken on each load, because the Loaded handler stays
            ' attached.
            Keyboard.Focus(element)
            SetDefaultFocusStyle(element)
        End If
    End Sub

    ''' <summary>
    ''' On CheckBox, RadioButton and Button, shows the template part named "Rectangle" when the
    ''' control has content, and hooks LostKeyboardFocus to hide it again; other element types are
    ''' left as they are.
    ''' </summary>
    Private Shared Sub SetDefaultFocusStyle(_focusElement As FrameworkElement)
        If TypeOf _focusElement Is CheckBox Then
            Dim cbox As CheckBox = TryCast(_focusElement, CheckBox)
            ' FindName returns Nothing when the template has no such part, and DirectCast passes
            ' Nothing through, hence the check below.
            Dim rect As Rectangle = DirectCast(cbox.Template.FindName("Rectangle", cbox), Rectangle)
            If rect IsNot Nothing Then
                If cbox.HasContent = True Then rect.Visibility = Windows.Visibility.Visible
            End If
            ' Removing before adding means repeated focusing leaves only one LostKeyboardFocus
            ' handler.
            RemoveHandler _focusElement.LostKeyboardFocus, AddressOf OnLostKeyBoardFocus
            AddHandler _focusElement.LostKeyboardFocus, AddressOf OnLostKeyBoardFocus
        ElseIf TypeOf _focusElement Is RadioButton Then
            Dim radioButton As RadioButton = TryCast(_focusElement, RadioButton)
            Dim rect As Rectangle = DirectCast(radioButton.Template.FindName("Rectangle", radioButton), Rectangle)
            If rect IsNot Nothing Then
                If radioButton.HasContent = True Then rect.Visibility = Windows.Visibility.Visible
            End If
            RemoveHandler _focusElement.LostKeyboardFocus, AddressOf OnLostKeyBoardFocus
            AddHandler _focusElement.LostKeyboardFocus, AddressOf OnLostKeyBoardFocus
        ElseIf TypeOf _focusElement Is Button Then
            Dim button As Button = TryCast(_focusElement, Button)
            Dim rect As Rectangle = DirectCast(button.Template.FindName("Rectangle", button), Rectangle)
            If rect IsNot Nothing Then
                If button.HasContent = True Then rect.Visibility = Windows.Visibility.Visible
            End If
            ' For a Button, the "border1" part takes the rectangle's stroke as its brush;
            ' OnLostKeyBoardFocus sets it back to white.
            Dim border As Border = DirectCast(button.Template.FindName("border1", button), Border)
            If border IsNot Nothing Then
                border.BorderBrush = rect.Stroke
            End If
            RemoveHandler _focusElement.LostKeyboardFocus, AddressOf OnLostKeyBoardFocus
            AddHandler _focusElement.LostKeyboardFocus, AddressOf OnLostKeyBoardFocus
        Else
            'DO Nothing here
        End If

    End Sub

    ''' <summary>
    ''' Undoes SetDefaultFocusStyle: hides the "Rectangle" part and, for a Button, paints "border1"
    ''' white; the handler stays attached for the next focus.
    ''' </summary>
    Private Shared Sub OnLostKeyBoardFocus(sender As Object, e As KeyboardFocusChangedEventArgs)
        Dim chkbox As CheckBox = TryCast(sender, CheckBox)
        If chkbox IsNot Nothing Then
            Dim rect As Rectangle = DirectCast(chkbox.Template.FindName("Rectangle", chkbox), Rectangle)
            If rect IsNot Nothing Then
                rect.Visibility = Windows.Visibility.Hidden
            End If
        Else
            Dim radioButton As RadioButton = TryCast(sender, RadioButton)
            If radioButton IsNot Nothing Then
                Dim rect As Rectangle = DirectCast(radioButton.Template.FindName("Rectangle", radioButton), Rectangle)
                If rect IsNot Nothing Then
                    rect.Visibility = Windows.Visibility.Hidden
                End If
            Else
                Dim button As Button = TryCast(sender, Button)
                If button IsNot Nothing Then
                    Dim rect As Rectangle = DirectCast(button.Template.FindName("Rectangle", button), Rectangle)
                    If rect IsNot Nothing Then
                        rect.Visibility = Windows.Visibility.Hidden
                    End If
                    Dim border As Border = DirectCast(button.Template.FindName("border1", button), Border)
                    If border IsNot Nothing Then
                        border.BorderBrush = System.Windows.Media.Brushes.White
                    End If
                Else

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Attached only for elements under a PopupContainer; focuses them and applies the focus style
    ''' each time they become visible.
    ''' </summary>
    Private Shared Sub OnElementIsVisibleChanged(ByVal sender As Object, ByVal e As DependencyPropertyChangedEventArgs)
        Dim element As FrameworkElement = TryCast(sender, FrameworkElement)
        If element Is Nothing Then Return

        ' A missing or non-Boolean NewValue counts as not visible.
        Dim isVisible As Boolean = If((e.NewValue IsNot Nothing AndAlso e.NewValue.[GetType]() Is GetType(Boolean)), CBool(e.NewValue), False)

        If isVisible Then
            ' The ancestor is looked up again at each change, so an element no longer under a
            ' PopupContainer gets no focus here.
            Dim parentPopup As PopupContainer = FindLogicalParent(Of PopupContainer)(element)

            If parentPopup IsNot Nothing Then
                Keyboard.Focus(element)
                SetDefaultFocusStyle(element)
            End If
        End If
    End Sub

#End Region

#Region "GiveFocusProperty related functions and methods"

    Public Shared Function GetGiveFocus(ByVal source As DependencyObject) As Boolean
        Return DirectCast(source.GetValue(GiveFocusProperty), Boolean)
    End Function

    Public Shared Sub SetGiveFocus(ByVal source As DependencyObject, ByVal value As Boolean)
        source.SetValue(GiveFocusProperty, value)
    End Sub

    Public Shared Sub GiveFocusChanged(ByVal sender As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)

        Dim element As FrameworkElement = TryCast(sender, FrameworkElement)

        If element IsNot Nothing Then
            ' A missing or non-Boolean NewValue counts as False.
            Dim giveFocus As Boolean = If((e.NewValue IsNot Nothing AndAlso TypeOf e.NewValue Is Boolean), CBool(e.NewValue), False)

            If giveFocus Then
                ' SetFocus does nothing for an element that is not yet loaded, and the flag is
                ' reset either way, so a True set before loading focuses nothing.
                SetFocus(element)
                ' Resetting raises this callback again with False, which returns without action.
                SetGiveFocus(element, False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Acts only on loaded elements. It marks the nearest ViewBase as a focus scope, then focuses
    ''' unless an enclosing PopupContainer is not Visible.
    ''' </summary>
    Private Shared Sub SetFocus(ByVal element As FrameworkElement)
        If element Is Nothing OrElse Not element.IsLoaded Then
            Return
        End If
        ' FindVisualParent starts at the element itself, so an element that is a ViewBase becomes
        ' its own focus scope.
        Dim focusScope As ViewBase = FindVisualParent(Of ViewBase)(element)
        If focusScope IsNot Nothing Then
            FocusManager.SetIsFocusScope(focusScope, True)
        End If

        Dim parentPopup As PopupContainer = FindLogicalParent(Of PopupContainer)(element)

        'Set the focus on this object if:
        '  a) There is no tab control containing this object
        '  b) There is a tab control containing this object, but it is visible
        If parentPopup Is Nothing OrElse (parentPopup IsNot Nothing AndAlso parentPopup.Visibility = Visibility.Visible) Then
            Keyboard.Focus(element)
        End If
    End Sub

#End Region

#Region "CheckValueOnFocusProperty related functions and methods"

    Public Shared Function GetCheckValueOnFocus(ByVal source As DependencyObject) As Boolean
        Return DirectCast(source.GetValue(CheckValueOnFocusProperty), Boolean)
    End Function

    Public Shared Sub SetCheckValueOnFocus(ByVal source As DependencyObject, ByVal value As Boolean)
        source.SetValue(CheckValueOnFocusProperty, value)
    End Sub

    ''' <summary>
    ''' Removing then adding runs on every change of the value and leaves exactly one PreviewKeyUp
    ''' handler per element.
    ''' </summary>
    Public Shared Sub CheckValueOnFocusChanged(ByVal sender As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)

        Dim element As FrameworkElement = TryCast(sender, FrameworkElement)

        If element IsNot Nothing Then
            RemoveHandler element.PreviewKeyUp, AddressOf OnFocusedElementPreviewKeyUp
            AddHandler element.PreviewKeyUp, AddressOf OnFocusedElementPreviewKeyUp
        End If
    End Sub

    ''' <summary>
    ''' Example: with MaxLength 4 and text "abcd", the key up gives 4 = 4, so focus moves to the
    ''' next element in tab order from the element that holds keyboard focus.
    ''' </summary>
    Private Shared Sub OnFocusedElementPreviewKeyUp(ByVal sender As Object, ByVal e As KeyEventArgs)
        Dim txtb As TextBox = TryCast(sender, TextBox)
        Dim request As TraversalRequest = New TraversalRequest(FocusNavigationDirection.[Next])
        If txtb IsNot Nothing Then
            If txtb.Text.Length = txtb.MaxLength Then
                Dim el As IInputElement = Keyboard.FocusedElement
                Dim tElement As UIElement = DirectCast(el, UIElement)
                If tElement IsNot Nothing Then
                    tElement.MoveFocus(request)
                End If
            End If
        End If
    End Sub
#End Region

#Region "DefaultCommand related functions and methods"

    ''' <summary>
    ''' Reads the value from the element rather than from e.NewValue; each handler is removed before
    ''' it is added, so re-registering never doubles it.
    ''' </summary>
    Public Shared Sub OnDefaultCommandChanged(ByVal sender As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim command As ICommand = TryCast(sender.GetValue(DefaultCommandProperty), ICommand)
        Dim element As UIElement = TryCast(sender, UIElement)
        If element Is Nothing Then Return

        ' The access key and Enter handlers are registered only if a command is set, the group is not
        ' read-only and CanExecute passes at the moment the property changes. These conditions are
        ' not checked again until the property changes.
        If command IsNot Nothing AndAlso Not CBool(sender.GetValue(SecurityBehaviors.GroupReadOnlyProperty)) AndAlso command.CanExecute(Nothing) Then
            AccessKeyManager.RemoveAccessKeyPressedHandler(sender, AddressOf OnDefaultAccessKeyPressed)
            AccessKeyManager.AddAccessKeyPressedHandler(sender, AddressOf OnDefaultAccessKeyPressed)
            ' PreviewKeyDown tunnels from the root, so this element sees Enter before the focused
            ' descendant does.
            element.RemoveHandler(UIElement.PreviewKeyDownEvent, m_DefaultCommandPreviewKeyDown)
            element.AddHandler(UIElement.PreviewKeyDownEvent, m_DefaultCommandPreviewKeyDown)
        Else
            AccessKeyManager.RemoveAccessKeyPressedHandler(sender, AddressOf OnDefaultAccessKeyPressed)
            element.RemoveHandler(UIElement.PreviewKeyDownEvent, m_DefaultCommandPreviewKeyDown)
        End If
    End Sub

    Public Shared Function GetDefaultCommand(ByVal element As DependencyObject) As ICommand
        Return TryCast(element.GetValue(DefaultCommandProperty), ICommand)
    End Function

    Public Shared Sub SetDefaultCommand(ByVal element As DependencyObject, ByVal value As ICommand)
        element.SetValue(DefaultCommandProperty, value)
    End Sub

    ''' <summary>
    ''' Acts only when Return is down and neither Tab nor either Shift key is held, so Shift+Enter
    ''' and Tab combinations pass through unchanged.
    ''' </summary>
    Public Shared Sub OnDefaultCommandPreviewKeyDown(ByVal sender As Object, ByVal e As KeyboardEventArgs)
        If Keyboard.IsKeyDown(Key.Return) AndAlso Not Keyboard.IsKeyDown(Key.Tab) AndAlso Not Keyboard.IsKeyDown(Key.LeftShift) AndAlso Not Keyboard.IsKeyDown(Key.RightShift) Then
            Dim element As UIElement = TryCast(sender, UIElement)
            If element Is Nothing Then Return

            Dim focused As IInputElement = Keyboard.FocusedElement
            If focused Is Nothing Then Return

            Dim focusedElement As UIElement = TryCast(focused, UIElement)
            AccessKeyManager.RemoveAccessKeyPressedHandler(element, AddressOf OnDefaultAccessKeyPressed)

            ' An Enter already handled on the way down runs nothing; the handler is re-registered
            ' and the method returns.
            If e.Handled Then
                element.RemoveHandler(UIElement.PreviewKeyDownEvent, m_DefaultCommandPreviewKeyDown)
                element.AddHandler(UIElement.PreviewKeyDownEvent, m_DefaultCommandPreviewKeyDown)
                Return
            End If

            ' Marking the preview event handled also stops the focused control from acting on this
            ' Enter in its own KeyDown.
            e.Handled = True
            If focusedElement IsNot Nothing Then
                ' If the reentrancy check returns False, the method returns before focus moves and
                ' before the ExitBlock at the end.
                If Not m_ReentranceyManager.CheckReentrancy(MonitorType.EnhancedFocusScope_MoveFocus) Then Return
                ' When a next element exists, moving to it and straight back puts the focused
                ' control through a lost and got focus cycle before the command runs.
                focusedElement.MoveFocus(New TraversalRequest(FocusNavigationDirection.[Next]))
                focusedElement.Focus()
            End If

            Dim command As ICommand = TryCast(element.GetValue(DefaultCommandProperty), ICommand)
            ' With no command, the handler is re-registered and the test below fails, so nothing
            ' runs.
            If command Is Nothing Then
                element.RemoveHandler(UIElement.PreviewKeyDownEvent, m_DefaultCommandPreviewKeyDown)
                element.AddHandler(UIElement.PreviewKeyDownEvent, m_DefaultCommandPreviewKeyDown)
            End If

            ' The conditions are checked again at key time, since the read-only group or
            ' CanExecute may differ from when the handler was registered.
            If command IsNot Nothing AndAlso Not CBool(element.GetValue(SecurityBehaviors.GroupReadOnlyProperty)) AndAlso command.CanExecute(Nothing) Then
                ' The command object itself is passed as the Execute parameter.
                command.Execute(command)
            End If

            element.RemoveHandler(UIElement.PreviewKeyDownEvent, m_DefaultCommandPreviewKeyDown)
            element.AddHandler(UIElement.PreviewKeyDownEvent, m_DefaultCommandPreviewKeyDown)
            ' Releases the reentrancy key checked before focus moved.
            m_ReentranceyManager.ExitBlock(MonitorType.EnhancedFocusScope_MoveFocus)
        End If
    End Sub

    ''' <summary>
    ''' Uses the same Enter filter as the PreviewKeyDown handler, adds a one-second gap between
    ''' runs, and is the only place that records the run time.
    ''' </summary>
    Public Shared Sub OnDefaultAccessKeyPressed(ByVal sender As Object, ByVal e As AccessKeyPressedEventArgs)
        If Keyboard.IsKeyDown(Key.Return) AndAlso Not Keyboard.IsKeyDown(Key.Tab) AndAlso Not Keyboard.IsKeyDown(Key.LeftShift) AndAlso Not Keyboard.IsKeyDown(Key.RightShift) Then
            ' Pressing Enter again less than one second after the last command run is ignored.
            ' Example: last run at 23:59:59.5 and now 00:00:00.2 the next day, 0.7 seconds later,
            ' so the handler returns.
            If (Now - LastDefaultCommandExecuteTime).TotalSeconds < 1 Then Return

            Dim element As DependencyObject = TryCast(sender, DependencyObject)
            If element Is Nothing Then Return

            Dim focused As IInputElement = Keyboard.FocusedElement
            If focused Is Nothing Then Return

            ' The handler is taken off while focus moves and the command runs, and is added back
            ' on every path below.
            AccessKeyManager.RemoveAccessKeyPressedHandler(element, AddressOf OnDefaultAccessKeyPressed)

            ' Focus is cycled through the event source rather than through
            ' Keyboard.FocusedElement.
            Dim sourceElement As UIElement = TryCast(e.Source, UIElement)
            ' With no UIElement source or an already handled event, the handler is re-added and
            ' the reentrancy key is checked and released at once, so no command runs.
            If sourceElement Is Nothing OrElse e.Handled Then
                AccessKeyManager.AddAccessKeyPressedHandler(element, AddressOf OnDefaultAccessKeyPressed)
                If Not m_ReentranceyManager.CheckReentrancy(MonitorType.EnhancedFocusScope_MoveFocus) Then Return
                m_ReentranceyManager.ExitBlock(MonitorType.EnhancedFocusScope_MoveFocus)
                Return
            End If

            ' Marking the event handled keeps later AccessKeyPressed listeners on the route from
            ' acting on the same press.
            e.Handled = True
            sourceElement.MoveFocus(New TraversalRequest(FocusNavigationDirection.[Next]))
            sourceElement.Focus()

            ' The command is read after the focus cycle, so it reflects any change that the focus
            ' loss caused.
            Dim command As ICommand = TryCast(element.GetValue(DefaultCommandProperty), ICommand)
            If command Is Nothing Then
                AccessKeyManager.AddAccessKeyPressedHandler(element, AddressOf OnDefaultAccessKeyPressed)
                Return
            End If

            If Not CBool(element.GetValue(SecurityBehaviors.GroupReadOnlyProperty)) AndAlso command.CanExecute(Nothing) Then
                ' A failed reentrancy check skips the command and leaves
                ' LastDefaultCommandExecuteTime unchanged.
                If Not m_ReentranceyManager.CheckReentrancy(MonitorType.EnhancedFocusScope_MoveFocus) Then
                    AccessKeyManager.AddAccessKeyPressedHandler(element, AddressOf OnDefaultAccessKeyPressed)
                    Return
                End If
                command.Execute(command)
                ' Starts the one-second gap checked at the top of this method.
                LastDefaultCommandExecuteTime = Now
            End If

            AccessKeyManager.AddAccessKeyPressedHandler(element, AddressOf OnDefaultAccessKeyPressed)
        End If
        ' Releases the reentrancy key checked before Execute.
        m_ReentranceyManager.ExitBlock(MonitorType.EnhancedFocusScope_MoveFocus)
    End Sub

#End Region

#Region "TrimExtraSpacesInTextBox"

    ''' <summary>
    ''' Only TextBoxes take part; the handler listens on KeyUp rather than on a preview event, so
    ''' the typed space is already in Text when trimming runs.
    ''' </summary>
    Public Shared Sub OnTrimSpacesInTextboxChanged(ByVal sender As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim txtb As TextBox = TryCast(sender, TextBox)
        If txtb Is Nothing Then
            Return
        End If
        If CBool(e.NewValue) Then
            AddHandler txtb.KeyUp, New KeyEventHandler(AddressOf OnTrimSpacesInTextboxKeyUp)
        Else
            RemoveHandler txtb.KeyUp, New KeyEventHandler(AddressOf OnTrimSpacesInTextboxKeyUp)
        End If
    End Sub

    ''' <summary>
    ''' Applies the same checks as OnTrimSpacesInTextboxKeyUp: the TextBox must hold keyboard focus
    ''' and the key must be Space.
    ''' </summary>
    Public Shared Sub OnPreviewTrimSpacesInTextboxKeyUp(ByVal sender As Object, ByVal e As KeyEventArgs)
        Dim txtb As TextBox = TryCast(sender, TextBox)
        If txtb Is Nothing Then Return

        ' Skips key ups that arrive after focus has left the box.
        If Not txtb.IsKeyboardFocusWithin Then Return


        ' Trim extra spaces in textbox and set the textbox text to the trimmed text.
        If e.Key = Key.Space Then
            TrimExtraSpaces(txtb)
        End If
    End Sub
    ''' <summary>
    ''' Attached by OnTrimSpacesInTextboxChanged; trims only when the released key is Space, so
    ''' typing letters never changes the text.
    ''' </summary>
    Public Shared Sub OnTrimSpacesInTextboxKeyUp(ByVal sender As Object, ByVal e As KeyEventArgs)
        Dim txtb As TextBox = TryCast(sender, TextBox)
        If txtb Is Nothing Then Return

        If Not txtb.IsKeyboardFocusWithin Then Return


        ' Trim extra spaces in textbox and set the textbox text to the trimmed text.
        If e.Key = Key.Space Then
            TrimExtraSpaces(txtb)
        End If
    End Sub

    ''' <summary>
    ''' Trims the text, leading spaces and all, but keeps one trailing space to part the next word. Example: "  John  " becomes "John ", and "John Smith" can be typed. The
    ''' caret keeps its distance from the end of the text.
    ''' </summary>
    Private Shared Sub TrimExtraSpaces(ByVal txtb As TextBox)
        ' The caret is kept as a distance from the end because trimming removes characters at the
        ' front. Example: "  abcd" with the caret at 4 gives a distance of 2; the text becomes
        ' "abcd" and the caret moves to 2, still after "ab".
        Dim caretFromEnd As Integer = txtb.Text.Length - txtb.CaretIndex
        Dim trimmed As String = txtb.Text.Trim()
        ' Text made only of spaces trims to "" and gets no space back, so the box is emptied and
        ' the caret set to 0.
        If trimmed.Length > 0 AndAlso txtb.Text.EndsWith(" ") Then trimmed &= " "
        ' Example: "ab " trims to "ab" and gets its one space back, matches the current text, and
        ' returns here.
        If trimmed = txtb.Text Then Return
        txtb.Text = trimmed
        ' Math.Max keeps the index from going below 0 when the caret sat among removed leading
        ' spaces. Example: "  ab" with the caret at 1 gives a distance of 3, and 2 - 3 = -1
        ' becomes 0.
        txtb.CaretIndex = Math.Max(trimmed.Length - caretFromEnd, 0)
    End Sub

    Public Shared Function GetTrimSpacesInTextbox(ByVal element As DependencyObject) As Boolean
        Return CBool(element.GetValue(TrimSpacesInTextboxProperty))
    End Function

    Public Shared Sub SetTrimSpacesInTextbox(ByVal element As DependencyObject, ByVal value As Boolean)
        element.SetValue(TrimSpacesInTextboxProperty, value)
    End Sub

#End Region

#Region "AutoNavigateWhenFull"

    ''' <summary>
    ''' Returns on a missing old value; otherwise True adds the KeyUp handler and False removes it,
    ''' matched by method on removal.
    ''' </summary>
    Public Shared Sub OnAutoNavigateWhenFullChanged(ByVal sender As DependencyObject,
                                                               ByVal e As DependencyPropertyChangedEventArgs)

        Dim txtb As TextBox = TryCast(sender, TextBox)
        If txtb Is Nothing Then
            Return
        End If
        If e.OldValue Is Nothing Then
            Return
        End If
        If CBool(e.NewValue) Then
            AddHandler txtb.KeyUp, New KeyEventHandler(AddressOf OnAutoNavigateWhenFullTextBoxKeyUp)

        Else
            RemoveHandler txtb.KeyUp, New KeyEventHandler(AddressOf OnAutoNavigateWhenFullTextBoxKeyUp)

        End If
    End Sub

    ''' <summary>
    ''' Moves focus on when the box is full, the key qualifies and Ctrl is not held. When
    ''' TrimSpacesInTextbox is set, it trims first so the length test sees the trimmed text.
    ''' </summary>
    Public Shared Sub OnAutoNavigateWhenFullTextBoxKeyUp(Sender As Object, ByVal e As KeyEventArgs)

        Dim _txtBox As TextBox = TryCast(Sender, TextBox)
        Dim isTextBoxFocused As Boolean = False
        If _txtBox Is Nothing Then
            Return
        End If
        If _txtBox.MaxLength = 0 Then Exit Sub
        'Ensure there is a max length applied to the textbox
        If CBool(_txtBox.GetValue(AutoNavigateWhenFullIgnoreSpacesProperty)) Then Exit Sub
        'If ignore spaces property is set to false then only navigate
        isTextBoxFocused = _txtBox.IsKeyboardFocusWithin

        ' A read-only group stops both trimming and navigation.
        Dim isGroupReadOnly As Boolean = CBool(_txtBox.GetValue(SecurityBehaviors.GroupReadOnlyProperty))
        If isGroupReadOnly Then
            Return
        End If
        ' Trimming can shorten the text. Example: with MaxLength 5, " abcd" becomes "abcd" (length
        ' 4), so focus stays.
        If CBool(_txtBox.GetValue(TrimSpacesInTextboxProperty)) Then
            TrimExtraSpaces(_txtBox)
        End If
        ' Full means the length is not below MaxLength. Example: with MaxLength 5, "abcde" (5)
        ' qualifies and "abcd" (4) does not.
        If Not _txtBox.Text.Length < _txtBox.MaxLength AndAlso isTextBoxFocused Then
            ' Only keys whose Key value lies in 34 to 43, 44 to 69 or 74 to 83 trigger the move.
            ' Example: a key of value 50 qualifies and one of value 70 does not.
            If (CInt(e.Key) >= 44 And CInt(e.Key) <= 69) Or (CInt(e.Key) >= 34 And CInt(e.Key) <= 43) Or (CInt(e.Key) >= 74 And CInt(e.Key) <= 83) Then
                ' Any key released while Ctrl is held leaves focus where it is.
                If Not ((Keyboard.Modifiers And ModifierKeys.Control) = ModifierKeys.Control) Then
                    ' The move starts from Keyboard.FocusedElement, which isTextBoxFocused shows
                    ' is inside this box.
                    Dim focusedElement As UIElement = DirectCast(Keyboard.FocusedElement, UIElement)

                    If focusedElement IsNot Nothing Then
                        ' Any exception from MoveFocus is swallowed.
                        Try
                            Dim request As TraversalRequest = New TraversalRequest(FocusNavigationDirection.[Next])
                            focusedElement.MoveFocus(request)
                        Catch ex As Exception
                        End Try

                    End If
                End If
            End If

        End If
    End Sub

    Public Shared Function GetAutoNavigateWhenFull(element As DependencyObject) As Boolean
        Return CBool(element.GetValue(AutoNavigateWhenFullProperty))
    End Function

    Public Shared Sub SetAutoNavigateWhenFull(element As DependencyObject, value As Boolean)
        element.SetValue(AutoNavigateWhenFullProperty, value)
    End Sub

#End Region

#Region "Autonavigateofflidz"

    ''' <summary>
    ''' Same wiring as OnAutoNavigateWhenFullChanged, for the space-aware handler.
    ''' </summary>
    Public Shared Sub OnAutoNavigateWhenFullIgnoreSpacesChanged(ByVal sender As DependencyObject,
                                                               ByVal e As DependencyPropertyChangedEventArgs)

        Dim txtb As TextBox = TryCast(sender, TextBox)
        If txtb Is Nothing Then
            Return
        End If
        If e.OldValue Is Nothing Then
            Return
        End If
        If CBool(e.NewValue) Then
            AddHandler txtb.KeyUp, New KeyEventHandler(AddressOf OnAutoNavigateWhenFullIgnoreSpacesKeyUp)

        Else
            RemoveHandler txtb.KeyUp, New KeyEventHandler(AddressOf OnAutoNavigateWhenFullIgnoreSpacesKeyUp)

        End If
    End Sub

    ''' <summary>
    ''' Differs from the plain handler in two ways: it does not trim, and the full text must contain
    ''' no space. Example: with MaxLength 5, "ab cd" stays and "abcde" moves on.
    ''' </summary>
    Public Shared Sub OnAutoNavigateWhenFullIgnoreSpacesKeyUp(Sender As Object, ByVal e As KeyEventArgs)

        Dim _txtBox As TextBox = TryCast(Sender, TextBox)
        Dim isTextBoxFocused As Boolean = False
        If _txtBox Is Nothing Then
            Return
        End If
        ' Unlike the plain handler, this one reads no other flag before deciding, so it acts
        ' whenever it is attached.
        If _txtBox.MaxLength = 0 Then Exit Sub
        'Ensure there is a max length applied to the textbox
        isTextBoxFocused = _txtBox.IsKeyboardFocusWithin

        Dim isGroupReadOnly As Boolean = CBool(_txtBox.GetValue(SecurityBehaviors.GroupReadOnlyProperty))
        If isGroupReadOnly Then
            Return
        End If
        If Not _txtBox.Text.Length < _txtBox.MaxLength Then

            ' A space anywhere in the text, whether leading, inner or trailing, stops the move,
            ' since no trimming happens first.
            If isTextBoxFocused AndAlso Not _txtBox.Text.Contains(" ") Then 'And spaces only name
                If (CInt(e.Key) >= 44 And CInt(e.Key) <= 69) Or (CInt(e.Key) >= 34 And CInt(e.Key) <= 43) Or (CInt(e.Key) >= 74 And CInt(e.Key) <= 83) Then
                    If Not ((Keyboard.Modifiers And ModifierKeys.Control) = ModifierKeys.Control) Then
                        Dim focusedElement As UIElement = DirectCast(Keyboard.FocusedElement, UIElement)

                        If focusedElement IsNot Nothing Then
                            Try
                                Dim request As TraversalRequest = New TraversalRequest(FocusNavigationDirection.[Next])
                                focusedElement.MoveFocus(request)
                            Catch ex As Exception
                            End Try

                        End If
                    End If
                End If

            End If

        End If
    End Sub

    Public Shared Function GetAutoNavigateWhenFullIgnoreSpaces(element As DependencyObject) As Boolean
        Return CBool(element.GetValue(AutoNavigateWhenFullIgnoreSpacesProperty))
    End Function

    Public Shared Sub SetAutoNavigateWhenFullIgnoreSpaces(element As DependencyObject, value As Boolean)
        element.SetValue(AutoNavigateWhenFullIgnoreSpacesProperty, value)
    End Sub

#End Region

#Region "Topmost"
    ''' <summary>
    '''  Dependency Property changed signature
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Public Shared Sub OnTopMostWhenInKeyboardFocusChanged(ByVal sender As DependencyObject,
                                                          ByVal e As DependencyPropertyChangedEventArgs)

        Dim elem As FrameworkElement = TryCast(sender, FrameworkElement)
        If elem Is Nothing Then
            Return
        End If
        ' True binds the element's TopmostElement to its own IsKeyboardFocusWithin through the
        ' AddBindingDP extension, so the z-order follows focus entering and leaving the element's
        ' subtree.
        If CBool(e.NewValue) Then
            UIExtentionMethods.AddBindingDP(Of FrameworkElement, FrameworkElement)(elem, elem,
                                                                    UIElement.IsKeyboardFocusWithinProperty,
                                                                    TopmostElementProperty,
                                                                    UpdateSourceTrigger.Default, Nothing, Nothing,
                                                                    BindingMode.Default, Nothing)
        Else
            ' ClearBinding also clears the value, so if TopmostElement was True it returns to
            ' False and OnTopmostElementChanged restores the saved ZIndex.
            BindingOperations.ClearBinding(elem, TopmostElementProperty)

        End If

    End Sub

    Public Shared Function GetTopMostWhenInKeyboardFocus(element As DependencyObject) As Boolean
        Return CBool(element.GetValue(TopMostWhenInKeyboardFocusProperty))
    End Function

    Public Shared Sub SetTopMostWhenInKeyboardFocus(element As DependencyObject, value As Boolean)
        element.SetValue(TopMostWhenInKeyboardFocusProperty, value)
    End Sub

#End Region

#Region "TopMostElement"
    Public Shared Sub OnTopMostElementKeyboardFocusChanged(ByVal sender As Object, ByVal e As RoutedEventArgs)

    End Sub

    ''' <summary>
    ''' Sets ZIndex to 99 while TopmostElement is True and back to the saved DefaultZIndex when
    ''' False. Example: ZIndex 3 is saved and becomes 99; on False, the current 99 is not below 99,
    ''' so the saved 3 is kept and restored.
    ''' </summary>
    Public Shared Sub OnTopmostElementChanged(sender As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim elem As FrameworkElement = TryCast(sender, FrameworkElement)
        If elem Is Nothing Then Return

        Dim currentZIndex As Integer = CInt(elem.GetValue(Panel.ZIndexProperty))
        Dim defaultZIndex As Object = elem.GetValue(DefaultZIndexProperty)
        ' An element already at 99 with nothing saved records 98, but this call uses 99 itself, so
        ' a later False lowers it to 98.
        If currentZIndex = 99 AndAlso (defaultZIndex Is Nothing) Then
            elem.SetValue(DefaultZIndexProperty, 98)
            defaultZIndex = 99
        ElseIf currentZIndex <> 99 AndAlso currentZIndex < 99 Then
            elem.SetValue(DefaultZIndexProperty, currentZIndex)
        End If

        ' For False, the saved DefaultZIndex is converted with CInt and applied.
        elem.SetValue(Panel.ZIndexProperty, If(CBool(e.NewValue), 99, CInt(defaultZIndex)))
    End Sub

    Public Shared Function GetTopmostElement(element As DependencyObject) As Boolean
        Return CBool(element.GetValue(TopmostElementProperty))
    End Function

    Public Shared Sub SetTopmostElement(element As DependencyObject, value As Boolean)
        element.SetValue(TopmostElementProperty, value)
    End Sub
#End Region

#Region "DefaultZIndexProperty for TopmostElement related functions and methods"

    Public Shared Sub OnDefaultZIndexChanged(sender As DependencyObject, e As DependencyPropertyChangedEventArgs)
    End Sub

    Public Shared Function GetDefaultZIndex(element As DependencyObject) As Integer
        Return CInt(element.GetValue(DefaultZIndexProperty))
    End Function

    Public Shared Sub SetDefaultZIndex(element As DependencyObject, value As Integer)
        element.SetValue(DefaultZIndexProperty, value)
    End Sub

#End Region

#Region "DependentElementProperty for TopmostElement property related functions and methods"

    Public Shared Function GetDependentElement(element As DependencyObject) As UIElement
        Return TryCast(element.GetValue(DependentElementProperty), UIElement)
    End Function

    Public Shared Sub SetDependentElement(element As DependencyObject, value As UIElement)
        element.SetValue(DependentElementProperty, value)
    End Sub


#End Region

#Region "Enhanced FocusScopeProperty related functions and methods"

    Private Shared Sub OnIsEnhancedFocusScopeChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim element As UIElement = TryCast(d, UIElement)
        If element Is Nothing Then
            Return
        End If

        If CBool(e.NewValue) Then
            ' Setting the inherited flag first makes every descendant hook GotKeyboardFocus, even
            ' when the element below passes the scope on instead of becoming one.
            element.SetValue(IsInEnhancedFocusScopeProperty, True)

            If CBool(e.NewValue) Then
                ' A ContentPresenter does not become a focus scope itself; it passes
                ' IsEnhancedFocusScope to its content now and, through the binding, whenever
                ' Content changes.
                If TypeOf element Is ContentPresenter Then
                    Dim presenter As ContentPresenter = DirectCast(element, ContentPresenter)
                    ' Binding the private property to the presenter's own Content makes
                    ' OnContentPresenterContentChanged run for each new Content.
                    BindingOperations.SetBinding(presenter, EnhancedFocusScopeContentProperty, New Binding("Content") With {.Source = presenter})
                    If d IsNot Nothing Then
                        Dim targetElement As UIElement = TryCast(presenter.Content, UIElement)
                        If targetElement IsNot Nothing Then
                            targetElement.SetValue(FocusHelper.IsEnhancedFocusScopeProperty, True)
                        End If
                    End If
                    Return
                ElseIf TypeOf element Is Frame Then
                    Dim frame As Frame = DirectCast(element, Frame)
                    AddHandler frame.Navigated, New System.Windows.Navigation.NavigatedEventHandler(AddressOf OnFrameSourceUpdated)
                    If d IsNot Nothing Then
                        Dim targetElement As UIElement = TryCast(frame.Content, UIElement)
                        If targetElement IsNot Nothing Then
                            targetElement.SetValue(FocusHelper.IsEnhancedFocusScopeProperty, True)
                        End If

                    End If
                    Return
                End If
            End If

            ' Any other UIElement becomes a real focus scope with cyclic Tab navigation, so Tab
            ' wraps around inside it, and is watched for keyboard focus leaving.
            FocusManager.SetIsFocusScope(element, True)
            KeyboardNavigation.SetTabNavigation(element, KeyboardNavigationMode.Cycle)
            AddHandler element.IsKeyboardFocusWithinChanged, New DependencyPropertyChangedEventHandler(AddressOf OnKeyboardFocusWithinChanged)

        Else
            ' Turning off clears the inherited flag, the focus scope and the focus-within handler
            ' for every element type, then takes the flag back from a presenter's or frame's
            ' current content.
            element.SetValue(IsInEnhancedFocusScopeProperty, False)
            FocusManager.SetIsFocusScope(element, False)
            RemoveHandler element.IsKeyboardFocusWithinChanged, New DependencyPropertyChangedEventHandler(AddressOf OnKeyboardFocusWithinChanged)

            If TypeOf element Is ContentPresenter Then
                Dim presenter As ContentPresenter = DirectCast(element, ContentPresenter)
                ' Clearing the binding stops later Content changes from passing the flag on again.
                BindingOperations.ClearBinding(presenter, EnhancedFocusScopeContentProperty)
                If d IsNot Nothing Then
                    Dim targetElement As UIElement = TryCast(presenter.Content, UIElement)
                    If targetElement IsNot Nothing Then
                        targetElement.SetValue(FocusHelper.IsEnhancedFocusScopeProperty, False)
                    End If
                End If
            ElseIf TypeOf element Is Frame Then
                Dim frame As Frame = DirectCast(element, Frame)
                RemoveHandler frame.Navigated, New System.Windows.Navigation.NavigatedEventHandler(AddressOf OnFrameSourceUpdated)
                If d IsNot Nothing Then
                    Dim targetElement As UIElement = TryCast(frame.Content, UIElement)
                    If targetElement IsNot Nothing Then
                        targetElement.SetValue(FocusHelper.IsEnhancedFocusScopeProperty, False)

                    End If
                End If
            End If
        End If

    End Sub

    Public Shared Function GetIsEnhancedFocusScope(ByVal element As UIElement) As Boolean
        Return CBool(element.GetValue(IsEnhancedFocusScopeProperty))
    End Function

    Public Shared Sub SetIsEnhancedFocusScope(ByVal element As UIElement, ByVal value As Boolean)
        element.SetValue(IsEnhancedFocusScopeProperty, value)
    End Sub

#End Region

#Region "Enhanced FocusScope Handler Events"

    ''' <summary>
    ''' Runs after each navigation of a watched Frame and sets both flags directly on the new page
    ''' content.
    ''' </summary>
    Private Shared Sub OnFrameSourceUpdated(source As Object, e As System.Windows.Navigation.NavigationEventArgs)
        Dim targetelemnet As UIElement = TryCast(TryCast(source, Frame).Content, UIElement)
        If targetelemnet IsNot Nothing Then
            targetelemnet.SetValue(FocusHelper.IsEnhancedFocusScopeProperty, True)
            targetelemnet.SetValue(FocusHelper.IsInEnhancedFocusScopeProperty, True)
        End If
    End Sub

    ''' <summary>
    ''' Runs as a binding callback whenever the presenter's Content changes; sets both flags on
    ''' UIElement content and ignores other content.
    ''' </summary>
    Private Shared Sub OnContentPresenterContentChanged(source As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim sourcePresenter As ContentPresenter = TryCast(source, ContentPresenter)
        Dim targetElement As UIElement = TryCast(sourcePresenter.Content, UIElement)
        If targetElement IsNot Nothing Then
            targetElement.SetValue(FocusHelper.IsEnhancedFocusScopeProperty, True)
            targetElement.SetValue(FocusHelper.IsInEnhancedFocusScopeProperty, True)
        End If
    End Sub

#End Region

#Region "IsInEnhancedFocusScopeProperty related functions and methods"

    ''' <summary>
    ''' Only the loss of focus from the whole scope acts; gaining focus does nothing.
    ''' </summary>
    Public Shared Sub OnKeyboardFocusWithinChanged(ByVal sender As Object, ByVal e As DependencyPropertyChangedEventArgs)
        Dim element As DependencyObject = TryCast(sender, DependencyObject)
        If element Is Nothing Then Return
        Dim ParentElement As UIElement = TryCast(element, UIElement)
        If CBool(e.NewValue) = False Then
            If ParentElement Is Nothing Then
                Return
            End If
            ' The handler is detached while RebindTraversalRequestFromParent moves focus around
            ' inside the scope, so those moves do not re-enter this method; it is attached again
            ' afterwards.
            RemoveHandler DirectCast(sender, UIElement).IsKeyboardFocusWithinChanged, New DependencyPropertyChangedEventHandler(AddressOf OnKeyboardFocusWithinChanged)
            RebindTraversalRequestFromParent(ParentElement)
            AddHandler DirectCast(sender, UIElement).IsKeyboardFocusWithinChanged, New DependencyPropertyChangedEventHandler(AddressOf OnKeyboardFocusWithinChanged)

        Else


        End If
    End Sub

    ''' <summary>
    ''' Runs on each descendant as the inherited value arrives or is cleared, adding or removing its
    ''' GotKeyboardFocus handler.
    ''' </summary>
    Public Shared Sub OnIsInEnhancedFocusScopeChanged(ByVal sender As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)

        Dim element As FrameworkElement = TryCast(sender, FrameworkElement)
        If element Is Nothing Then
            Return
        End If
        If CBool(e.NewValue) Then
            AddHandler element.GotKeyboardFocus, New KeyboardFocusChangedEventHandler(AddressOf OnGotKeyboardFocus)
        Else
            RemoveHandler element.GotKeyboardFocus, New KeyboardFocusChangedEventHandler(AddressOf OnGotKeyboardFocus)
        End If
    End Sub

    Public Shared Function GetIsInEnhancedFocusScope(ByVal element As DependencyObject) As Boolean
        Return CBool(element.GetValue(IsInEnhancedFocusScopeProperty))
    End Function

    Public Shared Sub SetIsInEnhancedFocusScope(ByVal element As DependencyObject, ByVal value As Boolean)
        element.SetValue(IsInEnhancedFocusScopeProperty, value)
    End Sub

    ''' <summary>
    ''' Removing before adding keeps one GotKeyboardFocus registration per element across repeated
    ''' loads.
    ''' </summary>
    Private Shared Sub IsInEnhancedFocusScope_OnLoaded(ByVal sender As Object, ByVal e As EventArgs)
        Dim element As FrameworkElement = TryCast(sender, FrameworkElement)
        If element Is Nothing Then
            Return
        End If
        RemoveHandler element.GotKeyboardFocus, AddressOf OnGotKeyboardFocus
        AddHandler element.GotKeyboardFocus, New KeyboardFocusChangedEventHandler(AddressOf OnGotKeyboardFocus)
    End Sub

    ''' <summary>
    ''' Detaches the handler that the Loaded counterpart adds.
    ''' </summary>
    Private Shared Sub IsInEnhancedFocusScope_OnUnloaded(ByVal sender As Object, ByVal e As EventArgs)
        Dim element As FrameworkElement = TryCast(sender, FrameworkElement)
        If element Is Nothing Then
            Return
        End If
        RemoveHandler element.GotKeyboardFocus, AddressOf OnGotKeyboardFocus
    End Sub

    ''' <summary>
    ''' GotKeyboardFocus bubbles, and elements throughout the scope carry this handler. Marking it
    ''' handled lets only the first handler reached, normally on the newly focused element, update
    ''' the scopes.
    ''' </summary>
    Private Shared Sub OnGotKeyboardFocus(ByVal sender As Object, ByVal e As KeyboardFocusChangedEventArgs)
        Dim focusedElement As UIElement = TryCast(sender, UIElement)

        If focusedElement Is Nothing Then
            Return
        End If
        UpdateFocusScopeFocusedElement(focusedElement)
        e.Handled = True
        ' Raises LostFocusEvent on the element that held keyboard focus before, through
        ' RaiseRoutedEvent.
        Dim oldfocusedElement As UIElement = TryCast(e.OldFocus, UIElement)
        If oldfocusedElement IsNot Nothing Then
            Try
                oldfocusedElement.RaiseRoutedEvent(UIElement.LostFocusEvent)
            Catch ex As Exception
                ' Only the dispatcher-suspended failure, matched by its message text, is ignored;
                ' any other exception is thrown again.
                If ex.Message <> "Cannot perform this operation while dispatcher processing is suspended." Then
                    Throw ex
                End If
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Walks up the visual tree from the focused element and stores it as FocusedElement on each
    ''' focus scope it meets; enhanced scopes let the walk continue, and the first ordinary scope
    ''' ends it. Example: for a Button in an enhanced Grid inside a Window, the Grid and then the
    ''' Window record the Button, and the walk stops at the Window.
    ''' </summary>
    Private Shared Sub UpdateFocusScopeFocusedElement(ByVal focusedElement As UIElement)
        Dim obj As DependencyObject = focusedElement
        If obj Is Nothing Then
            Return
        End If

        While obj IsNot Nothing
            If FocusManager.GetIsFocusScope(obj) Then
                obj.SetValue(FocusManager.FocusedElementProperty, focusedElement)
                If Not CBool(obj.GetValue(IsEnhancedFocusScopeProperty)) Then
                    Exit While
                End If
            End If
            ' At the root, GetParent returns Nothing, which also ends the loop.
            obj = VisualTreeHelper.GetParent(obj)
        End While
    End Sub

#End Region

#Region "GiveKeyboardFocusToSelectedItemProperty related functions and methods"

    Public Shared Function GetGiveKeyboardFocusToSelectedItem(ByVal source As DependencyObject) As Boolean
        Return DirectCast(source.GetValue(GiveKeyboardFocusToSelectedItemProperty), Boolean)
    End Function

    Public Shared Sub SetGiveKeyboardFocusToSelectedItem(ByVal source As DependencyObject, ByVal value As Boolean)
        source.SetValue(GiveKeyboardFocusToSelectedItemProperty, value)
    End Sub

    ''' <summary>
    ''' Only ListBoxes and their subclasses take part; True adds the SelectionChanged handler and
    ''' False removes it.
    ''' </summary>
    Public Shared Sub OnGiveKeyboardFocusToSelectedItemChanged(ByVal sender As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim listBox As ListBox = TryCast(sender, ListBox)
        If listBox Is Nothing Then
            Return
        End If

        If CBool(e.NewValue) Then
            AddHandler listBox.SelectionChanged, New SelectionChangedEventHandler(AddressOf OnSelectionChanged)
        Else
            RemoveHandler listBox.SelectionChanged, New SelectionChangedEventHandler(AddressOf OnSelectionChanged)
        End If
    End Sub

    Private Shared Sub OnSelectionChanged(ByVal sender As Object, ByVal e As SelectionChangedEventArgs)
        Dim listBox As ListBox = TryCast(sender, ListBox)
        If listBox Is Nothing Then
            Return
        End If

        ' A hidden list box, or one with no selection, leaves focus alone.
        If (listBox.SelectedItem IsNot Nothing) AndAlso listBox.IsVisible Then
            ' An item whose container is not generated, such as one virtualized out of view, gets no
            ' focus.
            TryCast(listBox.ItemContainerGenerator.ContainerFromIndex(listBox.SelectedIndex), ListBoxItem)?.Focus()
        End If
    End Sub
#End Region

#Region "Routed Functions & Method"

    ''' <summary>
    ''' Re-focuses the element the scope last recorded by cycling focus to the scope's first and
    ''' last element and then onto it, and finally returns keyboard focus to whatever held it when
    ''' the call began. Frames along the way are followed into their page content.
    ''' </summary>
    Public Shared Sub RebindTraversalRequestFromParent(ParentElement As UIElement)
        Dim LastFocusedElement As IInputElement = Keyboard.FocusedElement
        Dim TempParent As UIElement = ParentElement
        Dim CurFocusedElemnt As IInputElement = TryCast(ParentElement.GetValue(FocusManager.FocusedElementProperty), IInputElement)

        ' With nothing recorded, the scope itself is cycled and focus put back.
        If CurFocusedElemnt Is Nothing Then
            ToggleFocusAndReturn(TempParent)
            Keyboard.Focus(LastFocusedElement)
            Exit Sub
        End If
        Do
            ' A Frame recorded as the focused element is entered: its content's own FocusedElement
            ' is read, and the loop continues with it.
            If TypeOf CurFocusedElemnt Is Frame Then
                TempParent = TryCast(TryCast(CurFocusedElemnt, Frame).Content, UIElement)
                CurFocusedElemnt = TryCast(TempParent.GetValue(FocusManager.FocusedElementProperty), IInputElement)
                If CurFocusedElemnt Is Nothing Then
                    If TempParent IsNot Nothing Then
                        ToggleFocusAndReturn(TempParent)
                    End If
                    Keyboard.Focus(LastFocusedElement)
                    Exit Sub
                End If
            Else
                ' The first non-Frame element ends the loop; the original ParentElement, not a
                ' Frame's content, is cycled before that element is focused.
                TempParent = TryCast(CurFocusedElemnt, UIElement)
                If TempParent IsNot Nothing Then
                    ToggleFocusAndReturn(ParentElement, TempParent)
                End If
                Keyboard.Focus(LastFocusedElement)
                Exit Do
            End If
        Loop

    End Sub
    ''' <summary>
    ''' A Nothing parent falls back to cycling the element itself; otherwise the parent is moved to
    ''' its first and then its last element before Element is focused, with no exception handling
    ''' here.
    ''' </summary>
    Public Shared Sub ToggleFocusAndReturn(ParentElement As UIElement, Element As UIElement)
        If ParentElement Is Nothing Then
            ToggleFocusAndReturn(Element)
        Else
            ParentElement.MoveFocus(New TraversalRequest(FocusNavigationDirection.First))
            ParentElement.MoveFocus(New TraversalRequest(FocusNavigationDirection.Last))
            Element.Focus()
        End If

    End Sub
    ''' <summary>
    ''' Moves focus to the first and then the last element inside Element, then onto Element; any
    ''' exception is swallowed.
    ''' </summary>
    Public Shared Sub ToggleFocusAndReturn(Element As UIElement)
        Try
            Element.MoveFocus(New TraversalRequest(FocusNavigationDirection.First))
            Element.MoveFocus(New TraversalRequest(FocusNavigationDirection.Last))
            Element.Focus()
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Includes the element itself and returns Nothing when no element on the visual path up is a
    ''' T.
    ''' </summary>
    Public Shared Function FindVisualParent(Of T As UIElement)(element As UIElement) As T
        Dim parent As Visual = element

        While parent IsNot Nothing
            Dim correctlyTyped As T = TryCast(parent, T)

            If correctlyTyped IsNot Nothing Then
                Return correctlyTyped
            End If

            parent = TryCast(VisualTreeHelper.GetParent(parent), Visual)
        End While

        Return Nothing
    End Function

    ''' <summary>
    ''' Walks the logical tree, starting with the element itself; a logical parent that is not a
    ''' Visual, such as a ContentElement, ends the search with Nothing.
    ''' </summary>
    Public Shared Function FindLogicalParent(Of T As UIElement)(element As UIElement) As T
        Dim parent As Visual = element

        While parent IsNot Nothing
            Dim correctlyTyped As T = TryCast(parent, T)

            If correctlyTyped IsNot Nothing Then
                Return correctlyTyped
            End If

            parent = TryCast(LogicalTreeHelper.GetParent(parent), Visual)
        End While

        Return Nothing
    End Function
#End Region

#Region "Focus to First Child"

    ''' <summary>
    ''' True adds the Loaded handler and False removes it, matched by method.
    ''' </summary>
    Public Shared Sub OnSetFocusToFirstChildChanged(ByVal sender As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim elem As FrameworkElement = TryCast(sender, FrameworkElement)

        If elem Is Nothing Then
            Return
        End If

        If CBool(e.NewValue) Then
            AddHandler elem.Loaded, New RoutedEventHandler(AddressOf OnSetFocusToFirstChildLoaded)
        Else
            RemoveHandler elem.Loaded, New RoutedEventHandler(AddressOf OnSetFocusToFirstChildLoaded)
        End If
    End Sub

    ''' <summary>
    ''' Runs on every Loaded while the property is True, calling the
    ''' SetFocusToFirstFocusableEnabledElement extension on the element.
    ''' </summary>
    Private Shared Sub OnSetFocusToFirstChildLoaded(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim elem As FrameworkElement = TryCast(sender, FrameworkElement)

        elem.SetFocusToFirstFocusableEnabledElement()

    End Sub

    Public Shared Function GetSetFocusToFirstChild(element As DependencyObject) As Boolean
        Return CBool(element.GetValue(SetFocusToFirstChildProperty))
    End Function

    Public Shared Sub SetSetFocusToFirstChild(element As DependencyObject, value As Boolean)
        element.SetValue(SetFocusToFirstChildProperty, value)
    End Sub

#End Region

End Class
