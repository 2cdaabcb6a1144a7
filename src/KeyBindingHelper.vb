Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Collections.Generic
Imports System.Windows.Data
Imports System.Windows
Imports System.Windows.Threading
Imports Tormevo.Clinic.View.AttachedBehaviors.Extentions
Imports Tormevo.Clinic.ViewModel
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Framework
Imports Microsoft.Practices.Composite.Presentation.Events
Imports System.Windows.Controls.Primitives

''' <summary>
''' Tracks keys held on a page, shows hotkey hints after modifiers alone are held for 2 seconds, and
''' runs GlobalHotKey commands. It also handles Ctrl+Alt+E, Back, Alt+Left, F12 and F1 page-wide.
''' All state is Shared, so every page uses one key list and one timer.
''' </summary>
Public NotInheritable Class KeyBindingHelper

    Inherits DependencyObject

#Region "Member Variables"
    ''' <summary>
    ''' The single instance is the binding source for DisplayKeysDown and LocalKeysDown. It derives
    ''' from DependencyObject so these can be dependency properties.
    ''' </summary>
    Private Shared m_Instance As KeyBindingHelper
    Private Shared m_KeyTimer As DispatcherTimer

#End Region

#Region "Properties"
    ''' <summary>
    ''' This property is not attached and is set only on Instance; elements bind their
    ''' DependentDisplayKeys to it.
    ''' </summary>
    Public Shared ReadOnly DisplayKeysDownProperty As DependencyProperty = DependencyProperty.Register("DisplayKeysDown", GetType(IList(Of Key)), GetType(KeyBindingHelper), New PropertyMetadata(CType(Nothing, PropertyChangedCallback)))

    Public Shared ReadOnly DependentDisplayKeysProperty As DependencyProperty = DependencyProperty.RegisterAttached("DependentDisplayKeys", GetType(List(Of Key)), GetType(KeyBindingHelper), New UIPropertyMetadata(Nothing, AddressOf OnDependentDisplayKeysChanged))

    Public Shared ReadOnly DisplayKeysProperty As DependencyProperty = DependencyProperty.RegisterAttached("DisplayKeys", GetType(String), GetType(KeyBindingHelper), New UIPropertyMetadata(Nothing, AddressOf OnDisplayKeysChanged))

    ''' <summary>
    ''' Every element with a GlobalHotKey binds its KeysDown to this property, so each change
    ''' reaches OnKeysDownChanged on all of them.
    ''' </summary>
    Public Shared ReadOnly LocalKeysDownProperty As DependencyProperty = DependencyProperty.Register("LocalKeysDown", GetType(String), GetType(KeyBindingHelper), New PropertyMetadata(CType(Nothing, PropertyChangedCallback)))

    Public Shared ReadOnly KeysDownProperty As DependencyProperty = DependencyProperty.RegisterAttached("KeysDown", GetType(String), GetType(KeyBindingHelper), New UIPropertyMetadata(Nothing, AddressOf OnKeysDownChanged))

    Public Shared ReadOnly KeyBindingDisplayedProperty As DependencyProperty = DependencyProperty.RegisterAttached("KeyBindingDisplayed", GetType(Boolean), GetType(KeyBindingHelper), New UIPropertyMetadata(False, AddressOf OnKeyBindingDisplayedChanged))

    ''' <summary>
    ''' A single list of held keys for the whole application.
    ''' </summary>
    Private Shared m_KeysDown As New KeysDownListHelper()

    Private Shared m_IsInitialized As Boolean = False
    Private Shared m_IsHotkeysDisplayed As Boolean = False


#End Region

#Region "Methods"

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Gets the singleton instance of KeyBindingHelper
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property Instance() As KeyBindingHelper
        Get
            If m_Instance Is Nothing Then
                m_Instance = New KeyBindingHelper()
            End If
            Return m_Instance
        End Get

    End Property
    ''' <summary>
    ''' A set of keys that are displayed - if these are visible keys, they will appear in the 
    ''' DisplayKeysDown property when they are changed
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property DisplayKeysDown() As IList(Of Key)
        Get
            Return GetValue(DisplayKeysDownProperty)
        End Get
        Set(ByVal value As IList(Of Key))
            SetValue(DisplayKeysDownProperty, value)
        End Set
    End Property

    Public Shared Sub OnDependentDisplayKeysChanged(ByVal sender As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim uiElement As UIElement = TryCast(sender, UIElement)
        If IsNothing(uiElement) Then
            Return
        End If
        Dim list As IList(Of Key) = TryCast(e.NewValue, IList(Of Key))
        If IsNothing(list) Then
            ' A null list clears this element's hint, which happens each time a key-up resets
            ' DisplayKeysDown.
            uiElement.RemoveAdornerFromElementWithContentType(Of HotkeyInputControl)()
            Return
        End If
        Dim displayKeys As String = TryCast(uiElement.GetValue(DisplayKeysProperty), String)
        If displayKeys Is Nothing Then
            uiElement.RemoveAdornerFromElementWithContentType(Of HotkeyInputControl)()
            Return
        End If
        ' DisplayKeys is the key first, then the modifiers, as OnGlobalHotKeyChanged writes it,
        ' e.g. "F+Control+Shift" splits into F, Control, Shift.
        Dim displayKeysArray() As String = displayKeys.Split(New Char() {"+"c})
        'This is a fully qualified modifier and then a non-fully qualified key (Control+Shift+F+F)
        ' test that the modifier or modifiers match or get out of here - we have duplicate hotkeys and we are the wrong one
        Dim dependentKeys As New List(Of String)


        'Now Test everything
        For Each Key As Key In list
            'loop the displaykeysArray and test the 
            Dim keyName As String = KeysDownListHelper.ConvertKeyToStringWithUniqueModifiers(Key)
            ' Each held key must equal one of this element's modifier names. A key that matches
            ' none ends the method, so a hint shows only when every held key is one of this
            ' binding's modifiers.
            Dim haveModifierMatch As Boolean = False
            For Each displayKey As String In displayKeysArray
                If KeysDownListHelper.IsModifier(displayKey) Then
                    If keyName = displayKey Then
                        haveModifierMatch = True
                    End If
                End If
                ' Gathers every part of displayKeys, the key and the modifiers. Invoke on the
                ' current dispatcher runs the call inline on this thread.
                Dispatcher.CurrentDispatcher.Invoke(Sub() dependentKeys.AddUnique(displayKey))
            Next


            If Not haveModifierMatch Then
                Return
            End If
        Next

        'AddUnique all validkeys to displayKeys
        displayKeys = ""
        ' Rejoins the parts with "+", e.g. F, Control, Shift gives "F+Control+Shift".
        For Each validKey As String In dependentKeys
            If displayKeys = "" Then
                displayKeys = validKey
            Else
                displayKeys = displayKeys & "+" & validKey
            End If
        Next
        ' An empty held-key list never enters the loop, so dependentKeys stays empty and nothing
        ' is attached.
        If displayKeys.Length > 0 Then
            uiElement.AttachHotkeyDispayAdorner(displayKeys)
        End If
    End Sub

    Public Shared Function GetDependentDisplayKeys(ByVal element As DependencyObject) As List(Of Key)
        Return TryCast(element.GetValue(DependentDisplayKeysProperty), List(Of Key))
    End Function

    Public Shared Sub SetDependentDisplayKeys(ByVal element As DependencyObject, ByVal value As List(Of Key))
        element.SetValue(DependentDisplayKeysProperty, value)
    End Sub

    Public Shared Sub OnDisplayKeysChanged(ByVal sender As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim uiElement As UIElement = TryCast(sender, UIElement)
        If IsNothing(uiElement) Then
            Return
        End If
        ' Clearing DisplayKeys also clears the dependent list, which removes the hint.
        If IsNothing(e.NewValue) Then
            uiElement.SetValue(DependentDisplayKeysProperty, Nothing)
            Return
        End If
        ' Binds DependentDisplayKeys to Instance.DisplayKeysDown, so when OnElapsed publishes the
        ' held modifiers, every element with DisplayKeys is re-evaluated.
        uiElement.AddBindingDP(Instance, DisplayKeysDownProperty, DependentDisplayKeysProperty, UpdateSourceTrigger.Default, Nothing, Nothing, BindingMode.Default, Nothing)
    End Sub

    Public Shared Function GetDisplayKeys(ByVal element As DependencyObject) As String
        Return TryCast(element.GetValue(DisplayKeysProperty), String)
    End Function

    Public Shared Sub SetDisplayKeys(ByVal element As DependencyObject, ByVal value As String)
        element.SetValue(DisplayKeysProperty, value)
    End Sub

    ''' <summary>
    ''' The keys that are currently held down, as text
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property LocalKeysDown() As String
        Get
            Return GetValue(LocalKeysDownProperty)
        End Get
        Set(ByVal value As String)
            SetValue(LocalKeysDownProperty, value)
        End Set
    End Property

    Public Shared Sub OnKeysDownChanged(ByVal sender As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)

        Dim uiElement As UIElement = TryCast(sender, UIElement)

        If IsNothing(uiElement) Then
            Return
        End If

        ' Only elements that carry a GlobalHotKey react; KeysDown changes on other elements are
        ' ignored.
        Dim keyBinding As KeyBinding = TryCast(uiElement.GetValue(GlobalHotKeyProperty), KeyBinding)
        If keyBinding Is Nothing Then
            Return
        End If

        'Currently, only keys are verified. The modifiers are specified in xaml.  Since WPF only allows one character as a key,
        ' they get can get triggered falsely if another key trips the character.

        If Not m_KeysDown.KeysDown.Contains(keyBinding.Key) Then
            Return
        End If
        ' Modifiers.ToString() gives text such as "Control, Shift". Each listed modifier must be
        ' held; extra held modifiers do not block the command.
        For Each modifier As ModifierKeys In KeysDownListHelper.ConvertModifierStringModifierKeys(keyBinding.Modifiers.ToString())
            If Not m_KeysDown.ModifiersDown.Contains(modifier) Then
                Return
            End If
        Next

        ' Runs whenever the held-key text changes while the bound key and all of its modifiers are
        ' down, and only if the command can execute.
        If keyBinding.Command.CanExecute(keyBinding.CommandParameter) Then keyBinding.Command.Execute(keyBinding.CommandParameter)


    End Sub

    Public Shared Function GetKeysDown(ByVal element As DependencyObject) As String
        Return TryCast(element.GetValue(KeysDownProperty), String)
    End Function

    Public Shared Sub SetKeysDown(ByVal element As DependencyObject, ByVal value As String)
        element.SetValue(KeysDownProperty, value)
    End Sub


    Private Shared Property IsHotkeysDisplayed() As Boolean
        Get
            Return m_IsHotkeysDisplayed
        End Get
        Set(ByVal value As Boolean)
            ' RemoveHotkeys is published only on a true-to-false change, so repeated resets do not
            ' publish it again.
            If Not value And m_IsHotkeysDisplayed Then
                EventAggregatorservice.EventService.GetEvent(Of RemoveHotkeys)().Publish(True)
            End If
            m_IsHotkeysDisplayed = value
        End Set
    End Property


    Private Shared ReadOnly Property IsInitialized() As Boolean
        Get
            Return m_IsInitialized
        End Get
    End Property

    ''' <summary>
    ''' The setter acts only on a false-to-true change with a non-null page. Only the first page to
    ''' enable this gets the key handlers; after that, the setter returns early for every other
    ''' page.
    ''' </summary>
    Private Shared Property IsInitialized(ByVal _CurrentPage As Page) As Boolean
        Get
            Return m_IsInitialized
        End Get
        Set(ByVal value As Boolean)

            If m_IsInitialized = value Then
                Return
            End If
            If _CurrentPage Is Nothing Then
                Return
            End If

            'Future - May need to remove handlers on uninitialization if we keep recreating View Controls
            If value Then
                m_IsInitialized = True
                ' This constructor starts the timer, so it is stopped at once; it runs only during
                ' a 2-second wait.
                m_KeyTimer = New System.Windows.Threading.DispatcherTimer(New TimeSpan(0, 0, 2), System.Windows.Threading.DispatcherPriority.Normal, New EventHandler(AddressOf OnElapsed), System.Windows.Threading.Dispatcher.CurrentDispatcher)
                m_KeyTimer.Stop()
                AddHandler _CurrentPage.PreviewKeyDown, AddressOf OnPreviewKeyDown
                AddHandler _CurrentPage.PreviewKeyUp, AddressOf OnPreviewKeyUp
                AddHandler _CurrentPage.IsKeyboardFocusWithinChanged, AddressOf OnKeyboardFocusWithinChanged
            End If
        End Set
    End Property


    Public Shared Sub OnKeyBindingDisplayedChanged(ByVal sender As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim page As Page = TryCast(sender, Page)
        ' A false value does nothing: the handlers stay attached and the timer keeps its state.
        If CBool(e.NewValue) Then
            IsInitialized(page) = True
        Else

        End If
    End Sub

    Private Shared Sub OnPreviewKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        Dim _CurrentPage As Page = TryCast(sender, Page)
        If _CurrentPage Is Nothing Then
            Return
        End If

        ' Only when Add reports a change: hints are reset, the wait restarts if only modifiers are
        ' held, and the held-key text is published.
        ' With Alt held the key arrives as Key.System, and the real key is in SystemKey.
        If m_KeysDown.Add(If(e.Key = Key.System, e.SystemKey, e.Key)) Then
            IsHotkeysDisplayed = False
            m_KeyTimer.Stop()
            ' Pressing a non-modifier stops the wait, so hints appear only after modifiers alone
            ' are held for 2 seconds.
            If m_KeysDown.IsModifierOnlyList Then
                m_KeyTimer.Start()
            End If
            Instance.LocalKeysDown = m_KeysDown.ToString()

        End If
        ' Only the Alt and Control bits are tested, so an extra Shift still matches Ctrl+Alt+E.
        If e.Key = Key.E AndAlso
           (Keyboard.Modifiers And (ModifierKeys.Alt Or ModifierKeys.Control)) = (ModifierKeys.Alt Or ModifierKeys.Control) Then
            ' Note: when user uses this hotkey, the page is scrolled to the top
            '       to overcome that, the property for ValidationErrorSummary.BringIntoViewWhenVisible = "False" in ValidationErrorSummary.xaml
            '       see comments in ValidationErrorSummary.xaml.vb file for details
            Dim pageViewModel = DirectCast(_CurrentPage.DataContext, Shell)
            ' With validations in the footer, the first press minimizes any open summary. Only
            ' when none was open is the footer list hidden.
            If pageViewModel.ShowValidationsInFooter Then
                Dim foundSomethingToMinimize As Boolean = MinimizeValidationErrorSummaries(sender)
                If Not foundSomethingToMinimize Then
                    pageViewModel.HideValidationsInFooterCommand.Execute(Nothing)
                End If
            Else
                ' Called for its minimizing side effect; the result is not needed here.
                MinimizeValidationErrorSummaries(sender)
            End If
        End If
        ' Alt+Left arrives as Key.System with the real key in SystemKey. Both keys are swallowed
        ' outside text, rich text and password boxes, so there they edit text instead of
        ' navigating back.
        If (e.Key = Key.Back) OrElse (e.Key = Key.System AndAlso e.SystemKey = Key.Left AndAlso (Keyboard.Modifiers And ModifierKeys.Alt) = ModifierKeys.Alt) Then 'Backspace
            If Not (TypeOf e.OriginalSource Is TextBox Or TypeOf e.OriginalSource Is RichTextBox Or TypeOf e.OriginalSource Is PasswordBox) Then
                e.Handled = True
            End If
        End If
        ' Toggles the header, menu and footer together. The key is marked handled only when a
        ' shell page exists.
        If e.Key = Key.F12 Then
            If Not ShellPage.CurrentPage Is Nothing Then
                If Not ShellPage.CurrentPage.IsInFullScreenMode Then
                    ShellPage.CurrentPage.Footer.Visibility = System.Windows.Visibility.Collapsed
                    ShellPage.CurrentPage.Menu.Visibility = System.Windows.Visibility.Collapsed
                    ShellPage.CurrentPage.Header.Visibility = System.Windows.Visibility.Collapsed
                    ShellPage.CurrentPage.IsInFullScreenMode = True
                Else
                    ShellPage.CurrentPage.Footer.Visibility = System.Windows.Visibility.Visible
                    ShellPage.CurrentPage.Menu.Visibility = System.Windows.Visibility.Visible
                    ShellPage.CurrentPage.Header.Visibility = System.Windows.Visibility.Visible
                    ShellPage.CurrentPage.IsInFullScreenMode = False
                End If
                e.Handled = True
            End If
        End If
        ' F1 is never marked handled. Only the focused element's own help link is read; its
        ' parents are not searched.
        If (e.Key = Key.F1) Then 'F1
            Dim helpKey As String = Nothing 'Applications SHould only be able to set their own help key.  But if they do not, we force the dispay of the Applications Index of Help Topics.
            Dim fe As FrameworkElement = TryCast(Keyboard.FocusedElement, FrameworkElement)
            If fe IsNot Nothing Then
                helpKey = TryCast(fe.GetValue(AttachedProperties.ContextHelpLinkProperty), String)
            End If
            AttachedProperties.ShowHelp(helpKey)
        End If
    End Sub

    Private Shared Sub OnPreviewKeyUp(ByVal sender As Object, ByVal e As KeyEventArgs)
        'One possible scenario is that they press and hold down Control then since key repeat is on, it registers a key down. If they release the key (Control) immediately then this could fail to fire. In this case hide help keys when the Control key is released.

        'If they press down two modifiers at once and release them slowly we also remove hover.elapsed to add back in the hover buttons
        'This is being done due to multithreading and focus changes concerns
        m_KeyTimer.Stop()
        ' Releasing any key clears the shown hints first, even when the sender is not a Page.
        Instance.DisplayKeysDown = Nothing
        IsHotkeysDisplayed = False
        Dim _CurrentPage As Page = TryCast(sender, Page)
        If _CurrentPage Is Nothing Then
            Return
        End If
        m_KeysDown.Remove(If(e.Key = Key.System, e.SystemKey, e.Key))
        ' If only modifiers remain after a release, the 2-second wait starts again.
        If m_KeysDown.IsModifierOnlyList() Then
            m_KeyTimer.Start()
        End If
        'If we remove the initialization, then we have to unhook


        Instance.LocalKeysDown = m_KeysDown.ToString()
    End Sub

    Private Shared Sub OnKeyboardFocusWithinChanged(ByVal sender As Object, ByVal e As DependencyPropertyChangedEventArgs)
        'A way to deal with keys held down and focus is lost, we clear the keysdown
        ' One danger here is that the focus may be changed artifically.  
        m_KeysDown.Clear()
        IsHotkeysDisplayed = False
        m_KeyTimer.Stop()
    End Sub

    Private Shared Sub OnElapsed(ByVal sender As Object, ByVal e As EventArgs)

        ' Stops itself, so the hints are published once per wait.
        m_KeyTimer.Stop()

        ' Checked again because the held keys may have changed since the wait started.
        If m_KeysDown.IsModifierOnlyList() Then
            Instance.DisplayKeysDown = m_KeysDown.KeysDown
        End If

    End Sub

    Public Shared Function GetKeyBindingDisplayed(ByVal element As DependencyObject) As Boolean
        Return CBool(element.GetValue(KeyBindingDisplayedProperty))
    End Function

    Public Shared Sub SetKeyBindingDisplayed(ByVal element As DependencyObject, ByVal value As Boolean)
        element.SetValue(KeyBindingDisplayedProperty, value)
    End Sub

    Public Shared Sub OnGlobalHotKeyChanged(ByVal sender As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim frameworkElement As FrameworkElement = DirectCast(sender, FrameworkElement)
        If frameworkElement Is Nothing Then
            Return
        End If
        Dim keyBinding As KeyBinding = TryCast(e.NewValue, KeyBinding)
        If keyBinding Is Nothing Then
            Return
        End If
        If keyBinding.Key.ToString().Length = 0 Then
            Return
        End If

        ' Routed commands then start from the element that carries the binding.
        keyBinding.CommandTarget = frameworkElement
        ' Writes the key first and then the modifiers, the order that
        ' OnDependentDisplayKeysChanged splits and matches.
        frameworkElement.SetValue(DisplayKeysProperty, KeysDownListHelper.ConvertKeyToStringWithUniqueModifiers(keyBinding.Key) & "+" & keyBinding.Modifiers.ToString().Replace(","c, "+"c).Replace(" ", ""))
        ' Binds KeysDown to Instance.LocalKeysDown so every key press or release reaches
        ' OnKeysDownChanged for this element.
        frameworkElement.AddBindingDP(Instance, LocalKeysDownProperty, KeysDownProperty, UpdateSourceTrigger.Default, Nothing, Nothing, BindingMode.Default, Nothing)
    End Sub

    Public Shared ReadOnly GlobalHotKeyProperty As DependencyProperty = DependencyProperty.RegisterAttached("GlobalHotKey", GetType(KeyBinding), GetType(KeyBindingHelper), New UIPropertyMetadata(Nothing, AddressOf OnGlobalHotKeyChanged))

    Public Shared Function GetGlobalHotKey(ByVal element As DependencyObject) As KeyBinding
        Return TryCast(element.GetValue(GlobalHotKeyProperty), KeyBinding)
    End Function

    Public Shared Sub SetGlobalHotKey(ByVal element As DependencyObject, ByVal value As KeyBinding)

        element.SetValue(GlobalHotKeyProperty, value)
    End Sub

    'This will fire everytime a page is loaded, That should be OK.
    Friend Shared Sub OnAdornerLoad(ByVal sender As Object, ByVal e As RoutedEventArgs)
        'This is the page, listen for the removehotkeys event, each adorner will need to subscribe.  On Click Command call we want to also make an event to close all hotkeys

        Dim adornerHelper As AdornerHelper = TryCast(sender, AdornerHelper)
        EventAggregatorservice.EventService.GetEvent(Of RemoveHotkeys)().Subscribe(AddressOf adornerHelper.DisposeMe)

    End Sub
#Region "Validation Summary"
    ''' <summary>
    ''' Minimizes the inline and popup validation summaries of the page's top ViewBase if they are
    ''' open, and returns True if either was minimized. The ViewBase template must contain
    ''' Part_ViewBaseTopMostGrid and Part_ViewBaseValidationErrorSummary; the popup summary may be
    ''' absent.
    ''' </summary>
    Private Shared Function MinimizeValidationErrorSummaries(ByVal sender As Object) As Boolean
        Dim _CurrentPage As Page = TryCast(sender, Page)
        If _CurrentPage Is Nothing Then
            Return False
        End If

        Dim topMostViewBase As ViewBase = _CurrentPage.GetVisualChild(Of ViewBase)()
        If topMostViewBase Is Nothing Then Return False
        Dim topMostGrid As Grid = DirectCast(topMostViewBase.Template.FindName("Part_ViewBaseTopMostGrid", topMostViewBase), Grid)

        Dim _ValidationErrorSummary As ValidationErrorSummary = topMostGrid.GetNamedChild(Of ValidationErrorSummary)("Part_ViewBaseValidationErrorSummary")
        Dim minimizedSomthing As Boolean = False
        Dim viewModel As ViewModelBase = DirectCast(_ValidationErrorSummary.DataContext, ViewModelBase)
        ' Only a summary that is both visible and in popup mode counts as something to minimize.
        If (viewModel IsNot Nothing) AndAlso (viewModel.IsValidationErrorSummaryVisible) AndAlso (viewModel.ShowValidationErrorSummaryPopup) Then
            minimizedSomthing = True
            viewModel.OnMinimizeValidationErrorSummary(_ValidationErrorSummary.DataContext)
        End If

        Dim _ValidationErrorSummaryPopup As ValidationErrorSummary = topMostGrid.GetNamedChild(Of ValidationErrorSummary)("PopupValidationErrorSummary")

        If _ValidationErrorSummaryPopup IsNot Nothing Then
            viewModel = DirectCast(_ValidationErrorSummaryPopup.DataContext, ViewModelBase)
            If (viewModel IsNot Nothing) AndAlso (viewModel.IsValidationErrorSummaryVisible) AndAlso (viewModel.ShowValidationErrorSummaryPopup) Then
                minimizedSomthing = True
                viewModel.OnMinimizeValidationErrorSummary(_ValidationErrorSummaryPopup.DataContext)
            End If
        End If

        Return minimizedSomthing

    End Function

#End Region
#End Region

End Class
