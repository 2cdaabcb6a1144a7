Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input
Imports System.Windows.Interactivity
Imports Tormevo.Clinic.ViewModel
Imports C_CHCS = Tormevo.Clinic.ViewModel

Partial Public Class PopupContainer
    Inherits ContentControl

#Region " Class Variables "
    Private m_Shell As ShellPage
    Private m_ShellFrameGrid As FrameworkElement
    Private m_ViewBase As ViewBase
    Private m_ViewBaseContentGrid As FrameworkElement
    Private m_HideButton As Button
    Private m_UserControlInPopupWrapper As FrameworkElement      ' The user control that is being displayed in this popup
    Private m_PopupValidationErrorSummary As ValidationErrorSummary
    Private m_ViewBaseTopMostGrid As Grid   ' ViewBase at the popup level and ShellView at the shell level have the same grid at the top of the visual tree; the PopupWrapper and ShellFrameGrid is a child of that grid
    Private m_OrigShellFrameGridZIndex As Integer?
    Private m_ExpandCollapseButtonSizingDone As Boolean = False
    Private m_XCloseButtonCommandName As String
    Private m_CommentsButton As Button = Nothing
    Private m_AuditButton As Button = Nothing
    Private m_HelpButton As Button = Nothing
    Private m_CommentControl As Comments = Nothing
    Private m_CommentControlRichTextBox As RichTextBox = Nothing
    Private m_ThreadedCommentsControl As ThreadedComments
#End Region


#Region " IsModal Property "
    Public Shared ReadOnly IsModalProperty As DependencyProperty _
           = DependencyProperty.RegisterAttached("IsModal", GetType(Boolean), GetType(PopupContainer), New PropertyMetadata(True, New PropertyChangedCallback(AddressOf IsModal_PropertyChanged)))

    Public Shared Sub SetIsModal(ByVal obj As DependencyObject, ByVal value As Boolean)
        obj.SetValue(IsModalProperty, value)
    End Sub
    Public Shared Function GetIsModal(ByVal obj As DependencyObject) As Boolean
        Return CBool(obj.GetValue(IsModalProperty))
    End Function
    Private Shared Sub IsModal_PropertyChanged(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        ' Each attached-property callback below forwards the value only when the element's logical
        ' parent is already a PopupContainer. A value set before the element is parented is not
        ' forwarded until it changes again.
        Dim objParent As DependencyObject = DirectCast(o, FrameworkElement).Parent
        If objParent IsNot Nothing AndAlso TypeOf objParent Is PopupContainer Then
            Dim popup As PopupContainer = DirectCast(objParent, PopupContainer)
            popup.IsModal = CBool(e.NewValue)
        End If
    End Sub

    ''' <summary>
    ''' This property will display an application or module wide overlay within which all tabbing and
    ''' input will be sequestered. 
    ''' Adding an overlay to the Shell will not only block input but will block the navigation bar in 
    ''' the shell. To allow the user to continue accessing the shell navigation bar use the modality 
    ''' property below instead.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>    
    Public Property IsModal As Boolean
        Get
            ' IsModal defaults to True, so a popup is modal unless its content sets IsModal to
            ' False. Content must be set before this is read or written.
            Return PopupContainer.GetIsModal(DirectCast(Me.Content, DependencyObject))
        End Get
        Set(value As Boolean)
            PopupContainer.SetIsModal(DirectCast(Me.Content, DependencyObject), value)
        End Set
    End Property
#End Region

#Region " IsApplicationModal Property "
    Public Shared ReadOnly IsApplicationModalProperty As DependencyProperty _
           = DependencyProperty.RegisterAttached("IsApplicationModal", GetType(Boolean), GetType(PopupContainer), New PropertyMetadata(False, New PropertyChangedCallback(AddressOf IsApplicationModal_PropertyChanged)))

    Public Shared Sub SetIsApplicationModal(ByVal obj As DependencyObject, ByVal value As Boolean)
        obj.SetValue(IsApplicationModalProperty, value)
    End Sub
    Public Shared Function GetIsApplicationModal(ByVal obj As DependencyObject) As Boolean
        Return CBool(obj.GetValue(IsApplicationModalProperty))
    End Function
    Private Shared Sub IsApplicationModal_PropertyChanged(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim objParent As DependencyObject = DirectCast(o, FrameworkElement).Parent
        If objParent IsNot Nothing AndAlso TypeOf objParent Is PopupContainer Then
            Dim popup As PopupContainer = DirectCast(objParent, PopupContainer)
            popup.IsApplicationModal = CBool(e.NewValue)
        End If
    End Sub

    ''' <summary>
    ''' This property will display an overlay that will block access to the shell navigation bar as well 
    ''' as the input of items within the current ViewBase. The remainder of the shell and the tab strip will 
    ''' still be accessible. 
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property IsApplicationModal As Boolean
        Get
            ' IsApplicationModal defaults to False. Either flag set to True makes the ShowPopup
            ' setter raise the frame grid, bury the nav bar and block tabbing into the ViewBase.
            Return PopupContainer.GetIsApplicationModal(DirectCast(Me.Content, DependencyObject))
        End Get
        Set(value As Boolean)
            PopupContainer.SetIsApplicationModal(DirectCast(Me.Content, DependencyObject), value)
        End Set
    End Property
#End Region

#Region " TitleContent "
    Public Shared ReadOnly TitleContentProperty As DependencyProperty _
       = DependencyProperty.Register("TitleContent", GetType(Object), GetType(PopupContainer), _
       New FrameworkPropertyMetadata _
       (Nothing, FrameworkPropertyMetadataOptions.AffectsRender, New PropertyChangedCallback(AddressOf OnTitleContentPropertyChanged)))
    Public Property TitleContent() As Object
        Get
            Return Me.GetValue(TitleContentProperty)
        End Get
        Set(ByVal value As Object)
            Me.SetValue(TitleContentProperty, value)
        End Set
    End Property
    Private Shared Sub OnTitleContentPropertyChanged _
                    (ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        DirectCast(o, PopupContainer).TitleContent = e.NewValue
    End Sub
#End Region

#Region " Title "
    Public Shared ReadOnly TitleProperty As DependencyProperty _
           = DependencyProperty.RegisterAttached("Title", GetType(Object), GetType(PopupContainer), New FrameworkPropertyMetadata(Nothing, New PropertyChangedCallback(AddressOf TitleValue_PropertyChanged)))

    Public Shared Sub SetTitle(ByVal obj As DependencyObject, ByVal value As Object)
        obj.SetValue(TitleProperty, value)
    End Sub
    Public Shared Function GetTitle(ByVal obj As DependencyObject) As Object
        Return obj.GetValue(TitleProperty)
    End Function
    Private Shared Sub TitleValue_PropertyChanged(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim objParent As DependencyObject = DirectCast(o, FrameworkElement).Parent
        If objParent IsNot Nothing AndAlso TypeOf objParent Is PopupContainer Then
            Dim popup As PopupContainer = DirectCast(objParent, PopupContainer)
            popup.TitleContent = e.NewValue
        End If
    End Sub
#End Region

#Region " ShowPopup "
    Public Shared ReadOnly ShowPopupProperty As DependencyProperty _
           = DependencyProperty.RegisterAttached("ShowPopup", GetType(Boolean), GetType(PopupContainer), New FrameworkPropertyMetadata(New PropertyChangedCallback(AddressOf ShowPopupValue_PropertyChanged)))

    Public Shared Sub SetShowPopup(ByVal obj As DependencyObject, ByVal value As Boolean)
        obj.SetValue(ShowPopupProperty, value)
    End Sub
    Public Shared Function GetShowPopup(ByVal obj As DependencyObject) As Boolean
        Return CBool(obj.GetValue(ShowPopupProperty))
    End Function
    Private Shared Sub ShowPopupValue_PropertyChanged(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim objParent As DependencyObject = DirectCast(o, FrameworkElement).Parent
        If objParent IsNot Nothing AndAlso TypeOf objParent Is PopupContainer Then
            Dim popup As PopupContainer = DirectCast(objParent, PopupContainer)
            popup.ShowPopup = CBool(e.NewValue)
        End If
    End Sub

    ''' <summary>
    ''' This marks the popup as viewable. Once set to true, a popup is visible.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>

    Public Property ShowPopup As Boolean
        Get
            Return PopupContainer.GetShowPopup(DirectCast(Me.Content, DependencyObject))
        End Get
        Set(value As Boolean)

            ' The value is stored on Content, and FindContentGrid then walks up from this control.
            ' Content must already be a DependencyObject, because a null Content fails on
            ' GetValue/SetValue. Writing the attached value also re-enters
            ' ShowPopupValue_PropertyChanged. That call sets this property again with the same
            ' value, and WPF raises no second change for an equal value, so the loop ends there.
            PopupContainer.SetShowPopup(DirectCast(Me.Content, DependencyObject), value)
            FindContentGrid()  ' NOTE: We don't know if we can call this at PopupWrapper creation time

            If (value = True) Then

                Me.Visibility = Visibility.Visible

                ' NOTE: The reason that the ValidationErrorSummary is implemented on the ViewBase (rather than on the PopupWrapper) 
                ' is that we needed it to reside higher in the visual tree than the PopupWrapper's grid in order to get the ValidationErrorSummary 
                ' to receive tab focus.

                ' NOTE: It is possible that the Popup wrapped around is not a user control (e.g. a MessageBox).  Only UserControl's have DataContext
                If Not TypeOf (Me.Content) Is MessageBox Then
                    If (m_PopupValidationErrorSummary IsNot Nothing _
                       AndAlso m_UserControlInPopupWrapper IsNot Nothing _
                       ) Then
                        ' WPF raises no DataContext change when the same object is assigned again.
                        ' Clearing to Nothing first forces the summary's bindings to re-evaluate
                        ' against the popup's view model, even when it has not changed since the
                        ' last show.
                        m_PopupValidationErrorSummary.DataContext = Nothing
                        m_PopupValidationErrorSummary.DataContext = m_UserControlInPopupWrapper.DataContext
                    End If
                End If

                ' If modal, then lower the Shell Frame Grid and NavBar to get them off the top level so no clicks get to them.  
                ' Also, disable the tabbing into the parent ViewBase (so the focus remains on the popup's tab elements)
                If (Me.IsApplicationModal OrElse Me.IsModal) Then
                    If (m_ShellFrameGrid IsNot Nothing) Then
                        ' The current Z-index is captured before raising the frame grid to 10, so
                        ' that closing can put it back. A null m_OrigShellFrameGridZIndex means
                        ' the grid is not currently raised by this popup.
                        If Not m_OrigShellFrameGridZIndex.HasValue Then
                            m_OrigShellFrameGridZIndex = Controls.Panel.GetZIndex(m_ShellFrameGrid)
                        End If
                        Controls.Panel.SetZIndex(m_ShellFrameGrid, 10)
                    End If
                    SetNavBarZIndex(True)
                    If (m_ViewBaseContentGrid IsNot Nothing) Then
                        ' With tab navigation set to None on the ViewBase content, Tab cycles only
                        ' inside the popup. On close it is set to Continue, not to whatever value
                        ' it held before.
                        m_ViewBaseContentGrid.SetValue(KeyboardNavigation.TabNavigationProperty, KeyboardNavigationMode.None)
                    End If
                End If

                ' Focus is tried in three steps. First the default or first input element inside
                ' Content is tried, then the same search from this control, and finally Content
                ' itself receives logical focus within this focus scope.
                If Not UIExtentionMethods.SetFocusToDefaultOrFirstIInputElement(Of IInputElement)(DirectCast(Me.Content, UIElement), True) Then
                    ' no default element on UserControl, so set the focus to the UserControl
                    If Not UIExtentionMethods.SetFocusToDefaultOrFirstIInputElement(Of IInputElement)(Me, False) Then
                        ' no default element at the PopupWrapper level, so set the focus to the first focusable element in the UserControl (usually a txtbox)
                        FocusManager.SetFocusedElement(Me, DirectCast(Me.Content, UIElement))
                    End If
                End If

            Else

                ' Collapse the popup so it doesn't block clicks. If a click on the popup's background 
                ' is expected, not hiding, but rather using a mask is better.
                Me.Visibility = Visibility.Collapsed

                ' NOTE: The reason that popup's ViewModel tree will never be reached here is because the ValidationErrorSummary is not an child 
                ' element of the UserControlInPopupWrapper.  ValidationErrorSummary (and the ViewBase) are children of the actual ViewBase.  
                ' They reside higher in the visual tree than the PopupWrapper (so that ValidationErrorSummary can receive focus).  The DataContext 
                ' of the ValidationErrorSummary (and the CloseButtonText) are hooked up via direct DataContext settings rather than DataBinding.

                ' Try to set the VM of the popup's ValidationErrorSummary to invisible
                ' NOTE: It is possible that the Popup wrapped around is not a user control (e.g. a MessageBox).  Only UserControl's have DataContext
                If Not TypeOf (Me.Content) Is MessageBox Then
                    If m_UserControlInPopupWrapper IsNot Nothing Then
                        ' DirectCast raises an exception if the user control's DataContext is
                        ' anything other than a ViewModelBase, or null. Popups whose content is
                        ' not a MessageBox are expected to carry a ViewModelBase.
                        Dim popupVM As ViewModelBase = DirectCast(m_UserControlInPopupWrapper.DataContext, ViewModelBase)
                        If (popupVM IsNot Nothing) AndAlso popupVM.IsValidationErrorSummaryVisible Then
                            popupVM.IsValidationErrorSummaryVisible = False
                        End If
                        If m_PopupValidationErrorSummary IsNot Nothing Then
                            m_PopupValidationErrorSummary.DataContext = Nothing
                        End If
                    End If
                End If

                ' Set the focus back to the last known good state of the current view THEN set the popup's visibility to false. 
                ' If not, the focus can inadvertently get lost into the browser interface
                If CBool(Me.GetValue(ResetFocusToDefaultElementOnCloseProperty)) = True Then
                    ' reset focus to default element before changing visibility
                    SetFocusBackToDefaultElement()
                End If

                ' If modal, then restore the Shell Frame Grid and NavBar back to their original Z-orders.  
                ' Also, restore the tabbing into the parent ViewBase (restoring the focus is handled by the caller?)
                If (Me.IsApplicationModal OrElse Me.IsModal) Then
                    SetNavBarZIndex(False)
                    ' The saved index is restored only if one was captured. A popup that was shown
                    ' without a ShellFrameGrid being found leaves the grid untouched on close.
                    If (m_OrigShellFrameGridZIndex.HasValue = True) Then
                        Controls.Panel.SetZIndex(m_ShellFrameGrid, m_OrigShellFrameGridZIndex.Value)
                        m_OrigShellFrameGridZIndex = Nothing
                    End If

                    If (m_ViewBaseContentGrid IsNot Nothing) Then
                        m_ViewBaseContentGrid.SetValue(KeyboardNavigation.TabNavigationProperty, KeyboardNavigationMode.Continue)
                    End If
                End If

            End If

        End Set
    End Property

#End Region

#Region " KeepPositionAfterClose "
    Public Shared ReadOnly KeepPositionAfterCloseProperty As DependencyProperty _
           = DependencyProperty.RegisterAttached("KeepPositionAfterClose", GetType(Boolean), GetType(PopupContainer), New PropertyMetadata(False, New PropertyChangedCallback(AddressOf KeepPositionAfterClose_PropertyChanged)))

    Public Shared Sub SetKeepPositionAfterClose(ByVal obj As DependencyObject, ByVal value As Boolean)
        obj.SetValue(KeepPositionAfterCloseProperty, value)
    End Sub
    Public Shared Function GetKeepPositionAfterClose(ByVal obj As DependencyObject) As Boolean
        Return CBool(obj.GetValue(KeepPositionAfterCloseProperty))
    End Function
    Private Shared Sub KeepPositionAfterClose_PropertyChanged(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim objParent As DependencyObject = DirectCast(o, FrameworkElement).Parent
        If objParent IsNot Nothing AndAlso TypeOf objParent Is PopupContainer Then
            Dim popup As PopupContainer = DirectCast(objParent, PopupContainer)
            popup.KeepPositionAfterClose = CBool(e.NewValue)
        End If
    End Sub

    Public Property KeepPositionAfterClose As Boolean
        Get
            Return PopupContainer.GetKeepPositionAfterClose(DirectCast(Me.Content, DependencyObject))
        End Get
        Set(value As Boolean)
            PopupContainer.SetKeepPositionAfterClose(DirectCast(Me.Content, DependencyObject), value)
        End Set
    End Property
#End Region


#Region " XButtonVisibility "
    Public Shared ReadOnly XButtonVisibilityProperty As DependencyProperty _
       = DependencyProperty.Register("XButtonVisibility", GetType(Visibility), GetType(PopupContainer), New PropertyMetadata(Visibility.Visible))
    Public Property XButtonVisibility() As Visibility
        Get
            Return DirectCast(Me.GetValue(XButtonVisibilityProperty), Visibility)
        End Get
        Set(ByVal value As Visibility)
            Me.SetValue(XButtonVisibilityProperty, value)
        End Set
    End Property
#End Region

#Region " IsXButtonVisible "
    Public Shared ReadOnly IsXButtonVisibleProperty As DependencyProperty _
           = DependencyProperty.RegisterAttached("IsXButtonVisible", GetType(Boolean), GetType(PopupContainer), New PropertyMetadata(True, New PropertyChangedCallback(AddressOf IsXButtonVisible_PropertyChanged)))

    Public Shared Sub SetIsXButtonVisible(ByVal obj As DependencyObject, ByVal value As Boolean)
        obj.SetValue(IsXButtonVisibleProperty, value)
    End Sub
    Public Shared Function GetIsXButtonVisible(ByVal obj As DependencyObject) As Boolean
        Return CBool(obj.GetValue(IsXButtonVisibleProperty))
    End Function
    Private Shared Sub IsXButtonVisible_PropertyChanged(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim objParent As DependencyObject = DirectCast(o, FrameworkElement).Parent
        If objParent IsNot Nothing AndAlso TypeOf objParent Is PopupContainer Then
            Dim popup As PopupContainer = DirectCast(objParent, PopupContainer)
            ' Any value other than True collapses the X button, which also turns off
            ' Escape-to-close.
            If CBool(e.NewValue) Then
                popup.XButtonVisibility = Visibility.Visible
            Else
                popup.XButtonVisibility = Visibility.Collapsed
            End If
        End If
    End Sub
#End Region

#Region " ShowHelpButton "
    Public Shared ReadOnly ShowHelpButtonProperty As DependencyProperty _
   = DependencyProperty.Register("ShowHelpButton", GetType(Boolean), GetType(PopupContainer), New PropertyMetadata(True))

    Public Property ShowHelpButton() As Boolean
        Get
            Return DirectCast(Me.GetValue(ShowHelpButtonProperty), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me.SetValue(ShowHelpButtonProperty, value)
        End Set
    End Property
#End Region

#Region " IsHelpButtonVisible "
    Public Shared ReadOnly IsHelpButtonVisibleProperty As DependencyProperty _
         = DependencyProperty.RegisterAttached("IsHelpButtonVisible", GetType(Boolean), GetType(PopupContainer), New PropertyMetadata(True, New PropertyChangedCallback(AddressOf IsHelpButtonVisible_PropertyChanged)))

    Public Shared Sub SetIsHelpButtonVisible(ByVal obj As DependencyObject, ByVal value As Boolean)
        obj.SetValue(IsHelpButtonVisibleProperty, value)
    End Sub
    Public Shared Function GetIsHelpButtonVisible(ByVal obj As DependencyObject) As Boolean
        Return CBool(obj.GetValue(IsHelpButtonVisibleProperty))
    End Function
    Private Shared Sub IsHelpButtonVisible_PropertyChanged(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim objParent As DependencyObject = DirectCast(o, FrameworkElement).Parent
        If objParent IsNot Nothing AndAlso TypeOf objParent Is PopupContainer Then
            Dim popup As PopupContainer = DirectCast(objParent, PopupContainer)
            If CBool(e.NewValue) Then
                popup.ShowHelpButton = True
            Else
                popup.ShowHelpButton = False
            End If
        End If
    End Sub
#End Region


#Region " ExpandCollapseButtonVisibility "
    Public Shared ReadOnly ExpandCollapseButtonVisibilityProperty As DependencyProperty _
       = DependencyProperty.Register("ExpandCollapseButtonVisibility", GetType(Visibility), GetType(PopupContainer), New PropertyMetadata(Visibility.Collapsed))

    Public Property ExpandCollapseButtonVisibility() As Visibility
        Get
            Return DirectCast(Me.GetValue(ExpandCollapseButtonVisibilityProperty), Visibility)
        End Get
        Set(ByVal value As Visibility)
            Me.SetValue(ExpandCollapseButtonVisibilityProperty, value)
        End Set
    End Property
#End Region

#Region " IsExpandCollapseButtonVisible "
    Public Shared ReadOnly IsExpandCollapseButtonVisibleProperty As DependencyProperty _
           = DependencyProperty.RegisterAttached("IsExpandCollapseButtonVisible", GetType(Boolean), GetType(PopupContainer), New PropertyMetadata(False, New PropertyChangedCallback(AddressOf IsExpandCollapseButtonVisible_PropertyChanged)))

    Public Shared Sub SetIsExpandCollapseButtonVisible(ByVal obj As DependencyObject, ByVal value As Boolean)
        obj.SetValue(IsExpandCollapseButtonVisibleProperty, value)
    End Sub
    Public Shared Function GetIsExpandCollapseButtonVisible(ByVal obj As DependencyObject) As Boolean
        Return CBool(obj.GetValue(IsExpandCollapseButtonVisibleProperty))
    End Function
    Private Shared Sub IsExpandCollapseButtonVisible_PropertyChanged(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim objParent As DependencyObject = DirectCast(o, FrameworkElement).Parent
        If objParent IsNot Nothing AndAlso TypeOf objParent Is PopupContainer Then
            Dim popup As PopupContainer = DirectCast(objParent, PopupContainer)
            If CBool(e.NewValue) Then
                popup.ExpandCollapseButtonVisibility = Visibility.Visible
            Else
                popup.ExpandCollapseButtonVisibility = Visibility.Collapsed
            End If
        End If
    End Sub
#End Region

#Region " IsContentConstrained Property"

    ''' <summary>
    ''' Instance property writes on the PopupContainer also arrive here, with d being the popup
    ''' itself. Its Parent is not a PopupContainer, so it takes the Loaded branch, and
    ''' OnElementLoaded detaches again without acting.
    ''' </summary>
    Public Shared Sub OnIsContentConstrainedChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        ' When set from XAML the parent may not exist yet, so 
        ' the appropriate check will be done later in OnElementLoaded
        Dim objParent = DirectCast(d, FrameworkElement).Parent
        If objParent IsNot Nothing AndAlso TypeOf objParent Is PopupContainer Then
            Dim popup As PopupContainer = DirectCast(objParent, PopupContainer)
            popup.IsContentConstrained = CBool(e.NewValue)
        Else
            Dim frameworkElement = TryCast(d, FrameworkElement)
            If frameworkElement IsNot Nothing Then
                If Not frameworkElement.IsLoaded Then
                    ' An element whose value is set before it has a PopupContainer parent defers
                    ' the push until Loaded. It then finds the enclosing popup in the visual tree.
                    AddHandler frameworkElement.Loaded, AddressOf OnElementLoaded
                End If
            End If
        End If
    End Sub

    Public Shared Sub OnElementLoaded(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim fe = DirectCast(sender, FrameworkElement)

        ' To keep a constrained property from running into a constraint check here because it
        ' may not have been processed yet.
        If fe IsNot Nothing AndAlso TypeOf fe Is PopupContainer Then
            ' The handler is removed from the popup itself, where it was attached by its own
            ' instance property write.
            RemoveHandler DirectCast(e.OriginalSource, FrameworkElement).Loaded, AddressOf OnElementLoaded
            Return
        End If

        Dim parentPopupWrapper = UIExtentionMethods.GetVisualParent(Of PopupContainer)(fe)
        If parentPopupWrapper IsNot Nothing Then
            parentPopupWrapper.IsContentConstrained = GetIsContentConstrained(fe)
            ' The handler is detached only after a popup was found. Without one it stays attached
            ' and tries again on every later Loaded.
            RemoveHandler DirectCast(e.OriginalSource, FrameworkElement).Loaded, AddressOf OnElementLoaded
        Else
            ' Not sure what to do about elements that are not constrained in this case.
        End If
    End Sub

    Public Shared Function GetIsContentConstrained(element As DependencyObject) As Boolean
        Return CBool(element.GetValue(IsContentConstrainedProperty))
    End Function

    Public Shared Sub SetIsContentConstrained(element As DependencyObject, value As Boolean)
        element.SetValue(IsContentConstrainedProperty, value)
    End Sub

    Public Shared ReadOnly IsContentConstrainedProperty As _
        DependencyProperty = DependencyProperty.RegisterAttached("IsContentConstrained", GetType(Boolean), GetType(PopupContainer), New UIPropertyMetadata(False, AddressOf OnIsContentConstrainedChanged))
    Public Property IsContentConstrained() As Boolean
        Get
            Return GetIsContentConstrained(Me)
        End Get
        Set(ByVal value As Boolean)
            SetIsContentConstrained(Me, value)
        End Set
    End Property

#End Region

#Region " XCloseButtonCommandName "
    ' Name of the command to bind to the "X Closing Button"
    ' Note: if set as an attached property as follows, then it must be another Decorator, ContentControl, FrameworkElement in the Generic.xaml file of the PopupWrapper so it can be found here
    '                <Framework:PopupWrapper Framework:PopupWrapper.XCloseButtonCommandName="WorkWithResponsePreview" Grid.RowSpan="1">
    Public Shared ReadOnly XCloseButtonCommandNameProperty As DependencyProperty = DependencyProperty.RegisterAttached("XCloseButtonCommandName", GetType(String), GetType(PopupContainer), New UIPropertyMetadata(Nothing, AddressOf OnXCloseButtonCommandNameChanged))

    Public Shared Sub OnXCloseButtonCommandNameChanged(ByVal sender As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        ' Note: at this point, it is possible to resolve which user control is the PopupWrapper's UserControl and then find its DataContext, 
        ' but how do we resolve which user control within the ContentControl as this call gets triggered several times if more than one
        ' attacched dependency proprty is set
    End Sub

    Public Shared Function GetXCloseButtonCommandName(ByVal element As DependencyObject) As String
        Return TryCast(element.GetValue(XCloseButtonCommandNameProperty), String)
    End Function

    Public Shared Sub SetXCloseButtonCommandName(ByVal element As DependencyObject, ByVal value As String)
        element.SetValue(XCloseButtonCommandNameProperty, value)
    End Sub

    ' Note: this property is always CancelCommandName ("Cancel") for PopupWrapper (or any other popups(?)
    ' However, it may be CloseCommandName ("Close") for MDI children, for example
    Public Property XCloseButtonCommandName As String
        Get
            ' In VB an empty string also compares equal to Nothing, so both "" and an unset name
            ' fall back to CancelCommandName.
            If m_XCloseButtonCommandName = Nothing Then
                Return StringTable.CommandNames.CancelCommandName
            End If

            Return m_XCloseButtonCommandName
        End Get
        Set(value As String)
            m_XCloseButtonCommandName = value
        End Set
    End Property

#End Region

#Region " ResetFocusToDefaultElementOnClose "
    ' Useful for main consult controls: For example, when closing a 'notes' popup in the consult UC, control should return to that popup's default element.
    ' This is useful when closing popup's that occur in the non-modal manner
    Public Shared ReadOnly ResetFocusToDefaultElementOnCloseProperty As DependencyProperty = DependencyProperty.RegisterAttached("ResetFocusToDefaultElementOnClose", GetType(Boolean), GetType(PopupContainer), New UIPropertyMetadata(False, AddressOf OnResetFocusToDefaultElementOnCloseChanged))

    Public Shared Sub OnResetFocusToDefaultElementOnCloseChanged(ByVal sender As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        ' Note: at this point, it is possible to resolve which user control is the PopupWrapper's UserControl and then find its DataContext, 
        ' but how do we resolve which user control within the ContentControl as this call gets triggered several times if more than one
        ' attacched dependency proprty is set
    End Sub

    Public Shared Function GetResetFocusToDefaultElementOnClose(ByVal element As DependencyObject) As Boolean
        Return CBool(element.GetValue(ResetFocusToDefaultElementOnCloseProperty))
    End Function

    Public Shared Sub SetResetFocusToDefaultElementOnClose(ByVal element As DependencyObject, ByVal value As Boolean)
        element.SetValue(ResetFocusToDefaultElementOnCloseProperty, value)
    End Sub

#End Region

#Region " ThreadedComments"

#Region " ShowCommentsButton "
    Public Shared ReadOnly ShowCommentsButtonProperty As DependencyProperty _
    = DependencyProperty.Register("ShowCommentsButton", GetType(Boolean), GetType(PopupContainer), New PropertyMetadata(False))

    Public Property ShowCommentsButton() As Boolean
        Get
            Return DirectCast(Me.GetValue(ShowCommentsButtonProperty), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me.SetValue(ShowCommentsButtonProperty, value)
        End Set
    End Property
#End Region

#Region " ShowAuditButton "
    Public Shared ReadOnly ShowAuditButtonProperty As DependencyProperty _
                               = DependencyProperty.Register("ShowAuditButton", GetType(Boolean), GetType(PopupContainer), _
                               New FrameworkPropertyMetadata(False, FrameworkPropertyMetadataOptions.AffectsRender, New PropertyChangedCallback(AddressOf OnShowAuditButtonPropertyChanged)))
    Public Property ShowAuditButton As Boolean
        Get
            Return CBool(Me.GetValue(ShowAuditButtonProperty))
        End Get
        Set(value As Boolean)
            Me.SetValue(ShowAuditButtonProperty, value)
        End Set
    End Property

    Private Shared Sub OnShowAuditButtonPropertyChanged(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim popup As PopupContainer = CType(o, PopupContainer)
        popup.OnShowAuditButtonPropertyChanged(e)
    End Sub

    Private Sub OnShowAuditButtonPropertyChanged(ByVal e As DependencyPropertyChangedEventArgs)
        If Not m_AuditButton Is Nothing Then
            If CBool(e.NewValue) = True Then
                m_AuditButton.Visibility = Visibility.Visible
            Else
                m_AuditButton.Visibility = Visibility.Collapsed
            End If
        End If
    End Sub
#End Region

#Region " IsCommentsButtonVisible "
    Public Shared ReadOnly IsCommentsButtonVisibleProperty As DependencyProperty _
         = DependencyProperty.RegisterAttached("IsCommentsButtonVisible", GetType(Boolean), GetType(PopupContainer), New PropertyMetadata(False, New PropertyChangedCallback(AddressOf IsCommentsButtonVisible_PropertyChanged)))

    Public Shared Sub SetIsCommentsButtonVisible(ByVal obj As DependencyObject, ByVal value As Boolean)
        obj.SetValue(IsCommentsButtonVisibleProperty, value)
    End Sub
    Public Shared Function GetIsCommentsButtonVisible(ByVal obj As DependencyObject) As Boolean
        Return CBool(obj.GetValue(IsCommentsButtonVisibleProperty))
    End Function
    Private Shared Sub IsCommentsButtonVisible_PropertyChanged(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim objParent As DependencyObject = DirectCast(o, FrameworkElement).Parent
        If objParent IsNot Nothing AndAlso TypeOf objParent Is PopupContainer Then
            Dim popup As PopupContainer = DirectCast(objParent, PopupContainer)
            popup.ShowCommentsButton = CBool(e.NewValue)
        End If
    End Sub
#End Region

#Region " IsAuditButtonVisible "
    Public Shared ReadOnly IsAuditButtonVisibleProperty As DependencyProperty _
     = DependencyProperty.RegisterAttached("IsAuditButtonVisible", GetType(Boolean), GetType(PopupContainer), New PropertyMetadata(False, New PropertyChangedCallback(AddressOf IsAuditButtonVisible_PropertyChanged)))

    Public Shared Sub SetIsAuditButtonVisible(ByVal obj As DependencyObject, ByVal value As Boolean)
        obj.SetValue(IsAuditButtonVisibleProperty, value)
    End Sub
    Public Shared Function GetIsAuditButtonVisible(ByVal obj As DependencyObject) As Boolean
        Return CBool(obj.GetValue(IsAuditButtonVisibleProperty))
    End Function
    Private Shared Sub IsAuditButtonVisible_PropertyChanged(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim objParent As DependencyObject = DirectCast(o, FrameworkElement).Parent
        If objParent IsNot Nothing AndAlso TypeOf objParent Is PopupContainer Then
            Dim popup As PopupContainer = DirectCast(objParent, PopupContainer)
            popup.ShowAuditButton = CBool(e.NewValue)
        End If
    End Sub
#End Region

#Region " IsPopupCommentTextExists "
    ' Doing an attached property to propogate the Binding from XAML as the effect only binds the XAML
    ' to the parent (PopupWrapper), but not the control in Content (Comments control).
    Public Shared ReadOnly IsPopupCommentTextExistsProperty As DependencyProperty = DependencyProperty.RegisterAttached("IsPopupCommentTextExists", GetType(Boolean), GetType(PopupContainer), New FrameworkPropertyMetadata(False, New PropertyChangedCallback(AddressOf OnIsPopupCommentTextExistsPropertyChanged)))

    Public Shared Sub SetIsPopupCommentTextExists(ByVal obj As DependencyObject, ByVal value As Boolean)
        obj.SetValue(IsPopupCommentTextExistsProperty, value)
    End Sub

    Public Shared Function GetIsPopupCommentTextExists(ByVal obj As DependencyObject) As Boolean
        Return CBool(obj.GetValue(IsPopupCommentTextExistsProperty))
    End Function

    Private Shared Sub OnIsPopupCommentTextExistsPropertyChanged(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim objParent As DependencyObject = DirectCast(o, FrameworkElement).Parent
        If objParent IsNot Nothing AndAlso TypeOf objParent Is PopupContainer Then
            Dim popup As PopupContainer = DirectCast(objParent, PopupContainer)
            popup.IsCommentTextExists = DirectCast(e.NewValue, Boolean)
        End If
    End Sub
#End Region

#Region " IsCommentTextExists "
    Public Shared ReadOnly IsCommentTextExistsProperty As DependencyProperty _
       = DependencyProperty.Register("IsCommentTextExists", GetType(Boolean), GetType(PopupContainer), New FrameworkPropertyMetadata(False, FrameworkPropertyMetadataOptions.AffectsRender))

    ''' <summary>
    ''' Useful for ability to change the color of a comments button (or it's enclosing shape)
    ''' when the CommentText is 'something'.  For example, the ToggleButton could be bound to this
    ''' value.
    ''' </summary>    
    Public Property IsCommentTextExists() As Boolean
        Get
            Return CBool(Me.GetValue(IsCommentTextExistsProperty))
        End Get
        Set(value As Boolean)
            Me.SetValue(IsCommentTextExistsProperty, value)
        End Set
    End Property
#End Region

#Region " PopupCommentText "
    ' Doing an attached property to propogate the Binding from XAML as the effect only binds the XAML
    ' to the parent (PopupWrapper), but not the control in Content (Comments control).
    Public Shared ReadOnly PopupCommentTextProperty As DependencyProperty = DependencyProperty.RegisterAttached("PopupCommentText", GetType(String), GetType(PopupContainer), New FrameworkPropertyMetadata(String.Empty, New PropertyChangedCallback(AddressOf OnPopupCommentTextPropertyChanged)))

    Public Shared Sub SetPopupCommentText(ByVal obj As DependencyObject, ByVal value As String)
        obj.SetValue(PopupCommentTextProperty, value)
    End Sub

    Public Shared Function GetPopupCommentText(ByVal obj As DependencyObject) As String
        Return CStr(obj.GetValue(PopupCommentTextProperty))
    End Function

    Private Shared Sub OnPopupCommentTextPropertyChanged(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim objParent As DependencyObject = DirectCast(o, FrameworkElement).Parent
        If objParent IsNot Nothing AndAlso TypeOf objParent Is PopupContainer Then
            Dim popup As PopupContainer = DirectCast(objParent, PopupContainer)
            popup.CommentText = CStr(e.NewValue)
        End If
    End Sub
#End Region

#Region " CommentText "
    Public Shared ReadOnly CommentTextProperty As DependencyProperty _
    = DependencyProperty.Register("CommentText", GetType(String), GetType(PopupContainer), New FrameworkPropertyMetadata(String.Empty, FrameworkPropertyMetadataOptions.AffectsRender, New PropertyChangedCallback(AddressOf OnCommentTextPropertyChanged)))

    Public Property CommentText() As String
        Get
            Return CStr(Me.GetValue(CommentTextProperty))
        End Get
        Set(ByVal value As String)
            Me.SetValue(CommentTextProperty, value)
        End Set
    End Property

    Private Shared Sub OnCommentTextPropertyChanged(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim popup As PopupContainer = CType(o, PopupContainer)
        popup.OnCommentTextPropertyChanged(e)
    End Sub

    Private Sub OnCommentTextPropertyChanged(ByVal e As DependencyPropertyChangedEventArgs)
        ' Whitespace-only text counts as no comment. For example, "  " leaves IsCommentTextExists
        ' False, while " a" sets it True.
        IsCommentTextExists = Not String.IsNullOrWhiteSpace(CStr(e.NewValue))
        ' This pushes the value back onto Content, which re-enters
        ' OnPopupCommentTextPropertyChanged with the same value and so stops there. Content must
        ' be non-null for this call.
        SetPopupCommentText(DirectCast(Me.Content, DependencyObject), CStr(e.NewValue))
    End Sub
#End Region

#Region " PopulCommentTitleText "
    ' Doing an attached property to propogate the Binding from XAML as the effect only binds the XAML
    ' to the parent (PopupWrapper), but not the control in Content (Comments control).
    Public Shared ReadOnly PopupCommentTitleTextProperty As DependencyProperty = DependencyProperty.RegisterAttached("PopupCommentTitleText", GetType(String), GetType(PopupContainer), New FrameworkPropertyMetadata(String.Empty, New PropertyChangedCallback(AddressOf OnPopupCommentTitleTextPropertyChanged)))

    Public Shared Sub SetPopupCommentTitleText(ByVal obj As DependencyObject, ByVal value As String)
        obj.SetValue(PopupCommentTitleTextProperty, value)
    End Sub

    Public Shared Function GetPopupCommentTitleText(ByVal obj As DependencyObject) As String
        Return CStr(obj.GetValue(PopupCommentTitleTextProperty))
    End Function

    Private Shared Sub OnPopupCommentTitleTextPropertyChanged(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim objParent As DependencyObject = DirectCast(o, FrameworkElement).Parent
        If objParent IsNot Nothing AndAlso TypeOf objParent Is PopupContainer Then
            Dim popup As PopupContainer = DirectCast(objParent, PopupContainer)
            popup.CommentTitleText = CStr(e.NewValue)
        End If
    End Sub
#End Region

#Region " CommentTitleText "

    ''' <summary>
    ''' Title to put in the Comments control that is reused system-wide.
    ''' </summary>    
    Public Shared ReadOnly CommentTitleTextProperty As DependencyProperty _
    = DependencyProperty.Register("CommentTitleText", GetType(String), GetType(PopupContainer), New FrameworkPropertyMetadata(String.Empty, FrameworkPropertyMetadataOptions.AffectsRender))

    Public Property CommentTitleText() As String
        Get
            Return CStr(Me.GetValue(CommentTitleTextProperty))
        End Get
        Set(ByVal value As String)
            Me.SetValue(CommentTitleTextProperty, value)
        End Set
    End Property

#End Region

#Region " PopupCommentIsReadOnly "
    ' Doing an attached property to propogate the Binding from XAML as the effect only binds the XAML
    ' to the parent (PopupWrapper), but not the control in Content (Comments control).
    Public Shared ReadOnly PopupCommentIsReadOnlyProperty As DependencyProperty = DependencyProperty.RegisterAttached("PopupCommentIsReadOnly", GetType(Boolean), GetType(PopupContainer), New FrameworkPropertyMetadata(False, New PropertyChangedCallback(AddressOf OnPopupCommentIsReadOnlyPropertyChanged)))

    Public Shared Sub SetPopupCommentIsReadOnly(ByVal obj As DependencyObject, ByVal value As Boolean)
        obj.SetValue(PopupCommentIsReadOnlyProperty, value)
    End Sub

    Public Shared Function GetPopupCommentIsReadOnly(ByVal obj As DependencyObject) As Boolean
        Return CBool(obj.GetValue(PopupCommentIsReadOnlyProperty))
    End Function

    Private Shared Sub OnPopupCommentIsReadOnlyPropertyChanged(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim objParent As DependencyObject = DirectCast(o, FrameworkElement).Parent
        If objParent IsNot Nothing AndAlso TypeOf objParent Is PopupContainer Then
            Dim popup As PopupContainer = DirectCast(objParent, PopupContainer)
            popup.CommentIsReadOnly = DirectCast(e.NewValue, Boolean)
        End If
    End Sub
#End Region

#Region " CommentIsReadOnly "

    ''' <summary>
    ''' Control whether or not the Comments control arrives as read-only.
    ''' Useful when popup is displayed in the 'summary' mode.
    ''' </summary>    
    Public Shared ReadOnly CommentIsReadOnlyProperty As DependencyProperty _
    = DependencyProperty.Register("CommentIsReadOnly", GetType(Boolean), GetType(PopupContainer), New FrameworkPropertyMetadata(False))

    Public Property CommentIsReadOnly() As Boolean
        Get
            Return CBool(Me.GetValue(CommentIsReadOnlyProperty))
        End Get
        Set(ByVal value As Boolean)
            Me.SetValue(CommentIsReadOnlyProperty, value)
        End Set
    End Property

#End Region

#Region " UsePopupThreadedComments "

    ' Doing an attached property to propogate the Binding from XAML as the effect only binds the XAML
    ' to the parent (PopupWrapper), but not the control in Content (UserControl).
    Public Shared ReadOnly UsePopupThreadedCommentsProperty As DependencyProperty = DependencyProperty.RegisterAttached("UsePopupThreadedComments", GetType(Boolean), GetType(PopupContainer), New FrameworkPropertyMetadata(False, New PropertyChangedCallback(AddressOf OnUsePopupThreadedCommentsPropertyChanged)))

    Public Shared Sub SetUsePopupThreadedComments(ByVal obj As DependencyObject, ByVal value As Boolean)
        obj.SetValue(UsePopupThreadedCommentsProperty, value)
    End Sub

    Public Shared Function GetUsePopupThreadedComments(ByVal obj As DependencyObject) As Boolean
        Return CBool(obj.GetValue(UsePopupThreadedCommentsProperty))
    End Function

    Private Shared Sub OnUsePopupThreadedCommentsPropertyChanged(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim objParent As DependencyObject = DirectCast(o, FrameworkElement).Parent
        If objParent IsNot Nothing AndAlso TypeOf objParent Is PopupContainer Then
            Dim popup As PopupContainer = DirectCast(objParent, PopupContainer)
            popup.UseThreadedComments = DirectCast(e.NewValue, Boolean)
        End If
    End Sub
#End Region

#Region " UseThreadedComments "

    ''' <summary>
    ''' Mark whether or not the a popup wished to use the new Threaded comments rather than the linear
    ''' comments.
    ''' </summary>    
    Public Shared ReadOnly UseThreadedCommentsProperty As DependencyProperty _
    = DependencyProperty.Register("UseThreadedComments", GetType(Boolean), GetType(PopupContainer), New FrameworkPropertyMetadata(False, FrameworkPropertyMetadataOptions.AffectsRender))

    Public Property UseThreadedComments() As Boolean
        Get
            Return CBool(Me.GetValue(UseThreadedCommentsProperty))
        End Get
        Set(ByVal value As Boolean)
            Me.SetValue(UseThreadedCommentsProperty, value)
        End Set
    End Property

#End Region

#Region " PopupThreadedCommentsViewModelProperty "

    ' Doing an attached property to propogate the Binding from XAML as the effect only binds the XAML
    ' to the parent (PopupWrapper), but not the control in Content (UserControl).
    Public Shared ReadOnly PopupThreadedCommentsViewModelProperty As DependencyProperty = DependencyProperty.RegisterAttached("PopupThreadedCommentsViewModel", GetType(C_CHCS.ThreadedComments), GetType(PopupContainer), New FrameworkPropertyMetadata(New PropertyChangedCallback(AddressOf OnPopupThreadedCommentsViewModelPropertyChanged)))

    Public Shared Sub SetPopupThreadedCommentsViewModel(ByVal obj As DependencyObject, ByVal value As C_CHCS.ThreadedComments)
        obj.SetValue(PopupThreadedCommentsViewModelProperty, value)
    End Sub

    Public Shared Function GetPopupThreadedCommentsViewModel(ByVal obj As DependencyObject) As C_CHCS.ThreadedComments
        Return CType(obj.GetValue(PopupThreadedCommentsViewModelProperty), C_CHCS.ThreadedComments)
    End Function

    Private Shared Sub OnPopupThreadedCommentsViewModelPropertyChanged(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim objParent As DependencyObject = DirectCast(o, FrameworkElement).Parent
        If objParent IsNot Nothing AndAlso TypeOf objParent Is PopupContainer Then
            Dim popup As PopupContainer = DirectCast(objParent, PopupContainer)
            popup.ThreadedCommentsViewModel = CType(e.NewValue, C_CHCS.ThreadedComments)
        End If
    End Sub
#End Region

#Region " ThreadedCommentsViewModel "
    Public Shared ReadOnly ThreadedCommentsViewModelProperty As DependencyProperty _
          = DependencyProperty.Register("ThreadedCommentsViewModel", GetType(C_CHCS.ThreadedComments), GetType(PopupContainer), New FrameworkPropertyMetadata(New PropertyChangedCallback(AddressOf OnThreadedCommentsViewModelPropertyChanged)))

    Public Property ThreadedCommentsViewModel() As C_CHCS.ThreadedComments
        Get
            Return CType(Me.GetValue(ThreadedCommentsViewModelProperty), C_CHCS.ThreadedComments)
        End Get
        Set(ByVal value As C_CHCS.ThreadedComments)
            Me.SetValue(ThreadedCommentsViewModelProperty, value)
        End Set
    End Property

    Private Shared Sub OnThreadedCommentsViewModelPropertyChanged(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim popup As PopupContainer = CType(o, PopupContainer)
        popup.OnThreadedCommentsViewModelPropertyChanged(e)
    End Sub

    Private Sub OnThreadedCommentsViewModelPropertyChanged(ByVal e As DependencyPropertyChangedEventArgs)
        If m_ThreadedCommentsControl IsNot Nothing Then
            ' The old panel is collapsed and taken out of the top-level grid. Clearing the field
            ' makes the next comments click create a fresh panel.
            m_ThreadedCommentsControl.Visibility = Visibility.Collapsed
            UIElementHelper.RemoveFromTopLevelViewGrid(m_ThreadedCommentsControl)
            m_ThreadedCommentsControl = Nothing
        End If

        If e.OldValue IsNot Nothing Then
            Dim oldViewModel As C_CHCS.ThreadedComments = CType(e.OldValue, C_CHCS.ThreadedComments)
            RemoveHandler oldViewModel.CommentAdded, AddressOf OnThreadedCommentsChanged
            RemoveHandler oldViewModel.CommentDeleted, AddressOf OnThreadedCommentsChanged
        End If

        If e.NewValue IsNot Nothing Then
            Dim newViewModel As C_CHCS.ThreadedComments = CType(e.NewValue, C_CHCS.ThreadedComments)
            If newViewModel IsNot Nothing Then
                ' Only active comment items count toward IsCommentTextExists. An empty list or
                ' all-inactive items give False.
                IsCommentTextExists = newViewModel.CommentItems.Where(Function(c) c.IsActive).Any()
                ' The handlers are removed before being added so that assigning the same view
                ' model again never subscribes twice.
                RemoveHandler newViewModel.CommentAdded, AddressOf OnThreadedCommentsChanged
                AddHandler newViewModel.CommentAdded, AddressOf OnThreadedCommentsChanged
                RemoveHandler newViewModel.CommentDeleted, AddressOf OnThreadedCommentsChanged
                AddHandler newViewModel.CommentDeleted, AddressOf OnThreadedCommentsChanged
            End If
        End If
    End Sub

    Private Sub OnThreadedCommentsChanged(commentItem As C_CHCS.CommentItem)
        If ThreadedCommentsViewModel IsNot Nothing Then
            IsCommentTextExists = ThreadedCommentsViewModel.CommentItems.Where(Function(c) c.IsActive).Any()
        End If
    End Sub
#End Region

#Region " PopupThreadedCommentsAddButtonVisible "

    ' Doing an attached property to propogate the Binding from XAML as the effect only binds the XAML
    ' to the parent (PopupWrapper), but not the control in Content (UserControl).
    Public Shared ReadOnly PopupThreadedCommentsAddButtonVisibleProperty As DependencyProperty = DependencyProperty.RegisterAttached("PopupThreadedCommentsAddButtonVisible", GetType(Boolean), GetType(PopupContainer), New FrameworkPropertyMetadata(True, New PropertyChangedCallback(AddressOf OnPopupThreadedCommentsAddButtonVisiblePropertyChanged)))

    Public Shared Sub SetPopupThreadedCommentsAddButtonVisible(ByVal obj As DependencyObject, ByVal value As Boolean)
        obj.SetValue(PopupThreadedCommentsAddButtonVisibleProperty, value)
    End Sub

    Public Shared Function GetPopupThreadedCommentsAddButtonVisible(ByVal obj As DependencyObject) As Boolean
        Return CBool(obj.GetValue(PopupThreadedCommentsAddButtonVisibleProperty))
    End Function

    Private Shared Sub OnPopupThreadedCommentsAddButtonVisiblePropertyChanged(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim objParent As DependencyObject = DirectCast(o, FrameworkElement).Parent
        If objParent IsNot Nothing AndAlso TypeOf objParent Is PopupContainer Then
            Dim popup As PopupContainer = DirectCast(objParent, PopupContainer)
            popup.ThreadedCommentsAddButtonVisible = DirectCast(e.NewValue, Boolean)
        End If
    End Sub
#End Region

#Region " ThreadedCommentsAddButtonVisible "

    ''' <summary>
    ''' Mark whether or not the add button of the Threaded comments is visible.
    ''' </summary>    
    Public Shared ReadOnly ThreadedCommentsAddButtonVisibleProperty As DependencyProperty _
    = DependencyProperty.Register("ThreadedCommentsAddButtonVisible", GetType(Boolean), GetType(PopupContainer), New FrameworkPropertyMetadata(True, FrameworkPropertyMetadataOptions.AffectsRender))

    Public Property ThreadedCommentsAddButtonVisible() As Boolean
        Get
            Return CBool(Me.GetValue(ThreadedCommentsAddButtonVisibleProperty))
        End Get
        Set(ByVal value As Boolean)
            Me.SetValue(ThreadedCommentsAddButtonVisibleProperty, value)
        End Set
    End Property

#End Region
#End Region

#Region "Audit Details"
#Region " PopupAuditDetailsViewModel "
    Public Shared ReadOnly PopupAuditDetailsViewModelProperty As DependencyProperty _
    = DependencyProperty.RegisterAttached("PopupAuditDetailsViewModel", GetType(C_CHCS.AuditDetails), GetType(PopupContainer), _
    New FrameworkPropertyMetadata(New PropertyChangedCallback(AddressOf OnPopupAuditDetailsViewModelPropertyChanged)))

    Public Shared Sub SetPopupAuditDetailsViewModel(ByVal obj As DependencyObject, ByVal value As C_CHCS.AuditDetails)
        obj.SetValue(PopupAuditDetailsViewModelProperty, value)
    End Sub

    Public Shared Function GetPopupAuditDetailsViewModel(ByVal obj As DependencyObject) As C_CHCS.AuditDetails
        Return CType(obj.GetValue(PopupAuditDetailsViewModelProperty), C_CHCS.AuditDetails)
    End Function

    Private Shared Sub OnPopupAuditDetailsViewModelPropertyChanged(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim objParent As DependencyObject = DirectCast(o, FrameworkElement).Parent
        If objParent IsNot Nothing AndAlso TypeOf objParent Is PopupContainer Then
            Dim popup As PopupContainer = DirectCast(objParent, PopupContainer)
            popup.AuditDetailsViewModel = CType(e.NewValue, C_CHCS.AuditDetails)
        End If
    End Sub
#End Region

#Region " AuditDetailsViewModel "
    Public Shared ReadOnly AuditDetailsViewModelProperty As DependencyProperty _
          = DependencyProperty.Register("AuditDetailsViewModel", GetType(C_CHCS.AuditDetails), GetType(PopupContainer), New FrameworkPropertyMetadata(New C_CHCS.AuditDetails(), New PropertyChangedCallback(AddressOf OnAuditDetailsViewModelPropertyChanged)))

    Public Property AuditDetailsViewModel() As C_CHCS.AuditDetails
        Get
            Return CType(Me.GetValue(AuditDetailsViewModelProperty), C_CHCS.AuditDetails)
        End Get
        Set(ByVal value As C_CHCS.AuditDetails)
            Me.SetValue(AuditDetailsViewModelProperty, value)
        End Set
    End Property

    Private Shared Sub OnAuditDetailsViewModelPropertyChanged(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim popup As PopupContainer = CType(o, PopupContainer)
        popup.OnAuditDetailsViewModelPropertyChanged(e)
    End Sub

    Private Sub OnAuditDetailsViewModelPropertyChanged(ByVal e As DependencyPropertyChangedEventArgs)
        If Not m_AuditButton Is Nothing Then
            ' The audit button's DataContext follows the view model only once the button has been
            ' found on Loaded. Values set earlier are picked up there from AuditDetailsViewModel.
            m_AuditButton.DataContext = e.NewValue
        End If
    End Sub
#End Region
#End Region

#Region " PopulHelpLink "
    ' Doing an attached property to propogate the Binding from XAML as the effect only binds the XAML
    ' to the parent (PopupWrapper), but not the control in Content (Comments control).
    Public Shared ReadOnly PopupHelpLinkProperty As DependencyProperty = DependencyProperty.RegisterAttached("PopupHelpLink", GetType(String), GetType(PopupContainer), New FrameworkPropertyMetadata(String.Empty, New PropertyChangedCallback(AddressOf OnPopupHelpLinkPropertyChanged)))

    Public Shared Sub SetPopupHelpLink(ByVal obj As DependencyObject, ByVal value As String)
        obj.SetValue(PopupHelpLinkProperty, value)
    End Sub

    Public Shared Function GetPopupHelpLink(ByVal obj As DependencyObject) As String
        Return CStr(obj.GetValue(PopupHelpLinkProperty))
    End Function

    Private Shared Sub OnPopupHelpLinkPropertyChanged(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim objParent As DependencyObject = DirectCast(o, FrameworkElement).Parent
        If objParent IsNot Nothing AndAlso TypeOf objParent Is PopupContainer Then
            Dim popup As PopupContainer = DirectCast(objParent, PopupContainer)

            ' The help link is written to both the popup and its current Content. Content assigned
            ' later gets it from PopupWrapper_Loaded only when the popup's Content carries
            ' PopupHelpLink.
            popup.SetValue(AttachedProperties.HelpLinkProperty, CStr(e.NewValue))     ' Attached property; now make sure it ends up in Content
            If popup.Content IsNot Nothing Then
                Dim feContent As FrameworkElement = TryCast(popup.Content, FrameworkElement)
                ' TryCast yields Nothing for Content that is not a FrameworkElement, so Content
                ' here is expected to be one.
                feContent.SetValue(AttachedProperties.HelpLinkProperty, CStr(e.NewValue))                ' Attached property; now make sure it ends up in Content
            End If
        End If
    End Sub
#End Region

    Private Sub CommentsButton_Click(sender As Object, e As RoutedEventArgs)
        If UseThreadedComments Then
            HandleThreadedComments()
        Else
            If m_CommentControl Is Nothing Then
                m_CommentControl = New Comments()
                m_CommentControl.PopupParent = UIExtentionMethods.GetVisualParent(Of PopupContainer)(Me)
                m_CommentControl.TitleText = GetCommentTitle()

                ' The binding is TwoWay, so text typed in the panel flows back into CommentText.
                ' From there it reaches Content's PopupCommentText and IsCommentTextExists.
                Dim CommentTextBinding As Binding = New Binding("")
                CommentTextBinding.Mode = BindingMode.TwoWay
                CommentTextBinding.Source = Me
                CommentTextBinding.Path = New PropertyPath("CommentText")
                m_CommentControl.SetBinding(Comments.CommentTextProperty, CommentTextBinding)

                Dim CommentIsReadOnlyBinding As Binding = New Binding()
                CommentIsReadOnlyBinding.Source = Me
                CommentIsReadOnlyBinding.Path = New PropertyPath("CommentIsReadOnly")
                m_CommentControl.SetBinding(Comments.CommentIsReadOnlyProperty, CommentIsReadOnlyBinding)

                ' For RBAC:
                m_CommentControl.SetValue(SecurityBehaviors.GroupReadOnlyProperty, CBool(Me.GetVisualChild(Of UserControl)().GetValue(SecurityBehaviors.GroupReadOnlyProperty)))

                ' Add the comments as a child of the uppermost grid in the VisualTree
                UIElementHelper.AddToTopLevelViewGrid(Me, m_CommentControl)
                m_CommentControl.Visibility = Visibility.Visible

                ' ZIndex 100 puts the comments panel above the validation summary at 99 in the
                ' same top-level grid.
                m_CommentControl.SetValue(Panel.ZIndexProperty, 100)

                m_CommentControlRichTextBox = CType(m_CommentControl.FindName("CommentsRichTextBox"), RichTextBox)
            Else
                ' After the first click the same panel is reused, and each later click toggles its
                ' visibility.
                If m_CommentControl.Visibility = Visibility.Collapsed Then
                    m_CommentControl.Visibility = Visibility.Visible
                Else
                    m_CommentControl.Visibility = Visibility.Collapsed
                End If
            End If
        End If
    End Sub

    Private Sub HandleThreadedComments()
        If m_ThreadedCommentsControl Is Nothing Then
            m_ThreadedCommentsControl = New ThreadedComments()
            m_ThreadedCommentsControl.PopupParent = UIExtentionMethods.GetVisualParent(Of PopupContainer)(Me)
            ' The DataContext is fixed at creation. When ThreadedCommentsViewModel changes, the
            ' existing control is dropped so that the next click builds one bound to the new view
            ' model.
            m_ThreadedCommentsControl.DataContext = ThreadedCommentsViewModel
            m_ThreadedCommentsControl.Title = GetCommentTitle()

            Dim CommentIsReadOnlyBinding As Binding = New Binding()
            CommentIsReadOnlyBinding.Source = Me
            CommentIsReadOnlyBinding.Path = New PropertyPath("CommentIsReadOnly")
            m_ThreadedCommentsControl.SetBinding(ThreadedComments.IsReadOnlyProperty, CommentIsReadOnlyBinding)

            Dim ThreadedCommentsAddButtonVisibleBinding As Binding = New Binding()
            ThreadedCommentsAddButtonVisibleBinding.Source = Me
            ThreadedCommentsAddButtonVisibleBinding.Path = New PropertyPath("ThreadedCommentsAddButtonVisible")
            m_ThreadedCommentsControl.SetBinding(ThreadedComments.AddButtonVisibleProperty, ThreadedCommentsAddButtonVisibleBinding)

            ' For RBAC:
            m_ThreadedCommentsControl.SetValue(SecurityBehaviors.GroupReadOnlyProperty, CBool(Me.GetVisualChild(Of UserControl)().GetValue(SecurityBehaviors.GroupReadOnlyProperty)))

            ' Add the comments as a child of the uppermost grid in the VisualTree
            UIElementHelper.AddToTopLevelViewGrid(Me, m_ThreadedCommentsControl)
            m_ThreadedCommentsControl.Visibility = Visibility.Visible
        Else
            If m_ThreadedCommentsControl.Visibility = Visibility.Collapsed Then
                m_ThreadedCommentsControl.Visibility = Visibility.Visible
            Else
                m_ThreadedCommentsControl.Visibility = Visibility.Collapsed
            End If
        End If
    End Sub

    Private Function GetCommentTitle() As String
        Dim strCaption As String = "Comments"
        ' An empty or null title falls back to "Comments".
        If Not String.IsNullOrEmpty(CommentTitleText) Then
            strCaption = CommentTitleText
        End If
        Return strCaption
    End Function

    Private Sub HelpButton_Click(sender As Object, e As RoutedEventArgs)
        Dim strHelpLink As String = CStr(Me.GetValue(AttachedProperties.ContextHelpLinkProperty))
        AttachedProperties.ShowHelp(strHelpLink)
    End Sub

    Private Sub CommentsButton_Loaded(sender As Object, e As RoutedEventArgs)
        m_CommentsButton = CType(sender, Button)
        If ShowCommentsButton Then
            m_CommentsButton.Visibility = Visibility.Visible
        Else
            m_CommentsButton.Visibility = Visibility.Collapsed
        End If
    End Sub


#Region " Constructors "
    Public Sub New()
        InitializeComponent()
        Dim behaviors As BehaviorCollection = System.Windows.Interactivity.Interaction.GetBehaviors(Me)
        ' This behavior is what makes the popup draggable. The drag offset it leaves in
        ' RenderTransform is cleared on hide unless KeepPositionAfterClose is set.
        behaviors.Add(New Microsoft.Expression.Interactivity.Layout.MouseDragElementBehavior)
    End Sub
#End Region

#Region " Event Handlers "

    Private Sub HideButton_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim btn As Button = CType(sender, Button)
        ' The sender can be Nothing when Escape handling cannot find the HideButton by name. In
        ' that case nothing happens.
        If btn IsNot Nothing Then    ' NOTE: Button.Command is not the Content's command, this is the default command for this button
            Dim btnCommand As ICommand = btn.Command
            If (btnCommand Is Nothing) Then
                Me.ShowPopup = False
            Else
                ' A bound command whose CanExecute returns False leaves the popup open. The
                ' fallback to ShowPopup = False applies only when no command is bound at all.
                If (btnCommand.CanExecute(Nothing) = True) Then
                    btnCommand.Execute(Nothing)
                End If
            End If
        End If
    End Sub

    Private Sub PopupWrapper_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ' find the parent's "close" button
        If m_UserControlInPopupWrapper IsNot Nothing Then
            ' Loaded can fire more than once, for example after the template is re-applied or the
            ' element is re-parented. The old handler is detached first so DataContextChanged is
            ' never handled twice.
            RemoveHandler m_UserControlInPopupWrapper.DataContextChanged, AddressOf OnContentDataContextChanged
        End If

        m_HideButton = CType(Me.Template.FindName("HideButton", Me), Button)
        If m_HideButton IsNot Nothing Then
            Dim fe As FrameworkElement
            Dim cmdProp As Object = Nothing

            ' Content must be a FrameworkElement here, because DirectCast raises an exception for
            ' any other non-null type.
            fe = DirectCast(Content, FrameworkElement)
            Dim objFormCommandName As Object = fe.GetValue(PopupContainer.XCloseButtonCommandNameProperty)
            If (objFormCommandName IsNot Nothing) Then
                Me.XCloseButtonCommandName = objFormCommandName.ToString()
            End If

            ' The wrapped user control is tracked only when Content is a Panel whose first child
            ' already has a DataContext. Otherwise the close button keeps its default command, the
            ' validation summary is not set up, and DataContextChanged is not watched.
            If TypeOf Content Is Panel Then
                If (CType(Content, Panel).Children.Count > 0) Then
                    Dim obj As FrameworkElement = TryCast(CType(Content, Panel).Children(0), FrameworkElement)
                    If ((obj IsNot Nothing) AndAlso obj.DataContext IsNot Nothing) Then
                        m_UserControlInPopupWrapper = obj
                        cmdProp = obj.DataContext
                        ' The HideButton's Command is bound to a property on the user control's
                        ' DataContext, named by XCloseButtonCommandName. If no such property
                        ' exists, the binding yields no command and HideButton_Click falls back to
                        ' ShowPopup = False.
                        BindXCloseButtonCommand(m_UserControlInPopupWrapper, cmdProp)
                    End If
                End If
            End If
        End If

        If m_UserControlInPopupWrapper IsNot Nothing Then
            AddHandler m_UserControlInPopupWrapper.DataContextChanged, AddressOf OnContentDataContextChanged
        End If

        If m_CommentsButton Is Nothing Then
            m_CommentsButton = TryCast(Me.Template.FindName("Part_CommentsButton", Me), Button)
            If m_CommentsButton IsNot Nothing Then
                AddHandler m_CommentsButton.Click, AddressOf CommentsButton_Click
                If ShowCommentsButton Then
                    m_CommentsButton.Visibility = Visibility.Visible
                Else
                    m_CommentsButton.Visibility = Visibility.Collapsed
                End If
            End If
        End If

        If m_HelpButton Is Nothing Then
            m_HelpButton = TryCast(Me.Template.FindName("Part_HelpButton", Me), Button)
            If m_HelpButton IsNot Nothing Then
                ' An empty ContextHelpLink always hides the help button, whatever ShowHelpButton
                ' says.
                If String.IsNullOrEmpty(CStr(Me.GetValue(AttachedProperties.ContextHelpLinkProperty))) Then
                    m_HelpButton.Visibility = Visibility.Collapsed
                Else
                    If ShowHelpButton = False Then
                        m_HelpButton.Visibility = Visibility.Collapsed
                    Else
                        m_HelpButton.Visibility = Visibility.Visible
                    End If
                End If
            End If
        End If

        If m_AuditButton Is Nothing Then
            m_AuditButton = TryCast(Me.Template.FindName("Part_AuditButton", Me), Button)
            If Not m_AuditButton Is Nothing Then
                If ShowAuditButton Then
                    m_AuditButton.Visibility = Visibility.Visible
                    ' A single space keeps the tooltip from falling back to an earlier value.
                    m_AuditButton.ToolTip = " " ' If Nothing is not set showing still the value which in case of carete is shown
                    ' The audit callout is built only here, on the first Loaded in which
                    ' ShowAuditButton is True. Turning ShowAuditButton on later only changes the
                    ' button's visibility in OnShowAuditButtonPropertyChanged.
                    Dim calloutControl As CalloutContentControl = New CalloutContentControl()
                    Dim auditDetailsControl As AuditDetails = New AuditDetails()
                    m_AuditButton.DataContext = AuditDetailsViewModel
                    calloutControl.Content = auditDetailsControl
                    m_AuditButton.SetValue(AdornedPanelService.PanelContentProperty, calloutControl)
                Else
                    m_AuditButton.Visibility = Visibility.Collapsed
                End If
            End If
        End If

        ' Resolve the "child popup" elements (i.e. validationErrorSummary)
        ' NOTE: The reason that the ValidationErrorSummary is implemented on the ViewBase (rather than on the PopupWrapper) 
        ' is that we needed it to reside higher in the visual tree than the PopupWrapper's grid in order to get the ValidationErrorSummary 
        ' to receive tab focus.
        If Not TypeOf (Me.Content) Is MessageBox Then
            ' NOTE: It is possible that the Popup wrapped around is not a user control (e.g. a MessageBox).  Also, only UserControl's have DataContext
            If ((m_UserControlInPopupWrapper IsNot Nothing) AndAlso (TryCast(Me.m_UserControlInPopupWrapper, ViewBase) Is Nothing)) Then
                m_ViewBaseTopMostGrid = TryCast(Me.Parent, Grid)
                ' The summary is looked up by name in the top-most grid so that several popups
                ' under one ViewBase share one instance instead of each adding its own.
                m_PopupValidationErrorSummary = UIExtentionMethods.GetNamedChild(Of ValidationErrorSummary)(m_ViewBaseTopMostGrid, "PopupValidationErrorSummary")  ' NOTE: a Popup can have more than one popup of the same type
                If m_PopupValidationErrorSummary Is Nothing Then
                    m_PopupValidationErrorSummary = New ValidationErrorSummary
                    m_PopupValidationErrorSummary.Name = "PopupValidationErrorSummary"
                    ' ZIndex 99 keeps the summary above the popup and the nav bar, which sits at
                    ' 97 when restored. It stays below the comments panels added at 100.
                    m_PopupValidationErrorSummary.SetValue(Grid.ZIndexProperty, 99)
                    m_PopupValidationErrorSummary.SetValue(Grid.ColumnSpanProperty, 2)
                    m_ViewBaseTopMostGrid.Children.Add(m_PopupValidationErrorSummary)
                End If
                m_PopupValidationErrorSummary.DataContext = Nothing
                m_PopupValidationErrorSummary.DataContext = m_UserControlInPopupWrapper.DataContext
            End If
        End If

        If (String.IsNullOrEmpty(GetPopupHelpLink(TryCast(Me.Content, DependencyObject))) = False) Then
            ' The value is cleared before it is set so that the popup's explicit help link
            ' replaces any value a style trigger applied to Content when it was shown.
            DirectCast(Me.Content, DependencyObject).ClearValue(AttachedProperties.HelpLinkProperty)      ' Clear out any helpLink value set (via the style trigger in the Popup's xaml on ShowPopup)
            DirectCast(Me.Content, DependencyObject).SetValue(AttachedProperties.HelpLinkProperty, GetPopupHelpLink(TryCast(Me.Content, DependencyObject)))
        End If
    End Sub

    Private Sub OnContentDataContextChanged(ByVal sender As Object, ByVal e As DependencyPropertyChangedEventArgs)
        If (m_UserControlInPopupWrapper.DataContext IsNot Nothing) Then
            BindXCloseButtonCommand(m_UserControlInPopupWrapper, m_UserControlInPopupWrapper.DataContext)
            If m_PopupValidationErrorSummary IsNot Nothing Then
                m_PopupValidationErrorSummary.DataContext = Nothing
                m_PopupValidationErrorSummary.DataContext = m_UserControlInPopupWrapper.DataContext
            End If
        Else
            If m_PopupValidationErrorSummary IsNot Nothing Then
                m_PopupValidationErrorSummary.DataContext = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' XCloseButtonCommandName is read at bind time. Changing the name afterwards has no effect
    ''' until the next Loaded or DataContext change rebinds the command.
    ''' </summary>
    Private Sub BindXCloseButtonCommand(ByVal contentElement As DependencyObject, ByVal contentsDataContext As Object)
        If contentElement IsNot Nothing AndAlso contentsDataContext IsNot Nothing Then
            Dim binding As New Binding()
            binding.Source = contentsDataContext
            binding.Path = New PropertyPath(XCloseButtonCommandName)
            ' Note: at this point, the command name may not get resolved so guard code knows to check if the xclose button command
            ' is bound before applying it
            m_HideButton.SetBinding(Button.CommandProperty, binding)
        End If
    End Sub

    Private Sub ExpandCollapseButton_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        If m_ExpandCollapseButtonSizingDone = False Then
            Dim frameworkelementPartContentOuterBorder As FrameworkElement = CType(Me.Template.FindName("Part_ContentOuterBorder", Me), FrameworkElement)
            If (frameworkelementPartContentOuterBorder IsNot Nothing) Then
                ' Set up the VerticalAlignment to Top
                frameworkelementPartContentOuterBorder.VerticalAlignment = VerticalAlignment.Top

                If m_ViewBaseContentGrid IsNot Nothing Then
                    ' Vertically center the content outer border
                    Dim extraRoom As Double = (m_ViewBaseContentGrid.ActualHeight - frameworkelementPartContentOuterBorder.ActualHeight) / 2
                    frameworkelementPartContentOuterBorder.Margin = New Thickness(0, extraRoom, 0, 0)
                End If
            End If

            ' The flag is set even when the border part is missing, so positioning is attempted
            ' only on the first click.
            m_ExpandCollapseButtonSizingDone = True
        End If
    End Sub

    Private Sub PopupWrapper_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Me.IsVisibleChanged
        If Not Me.IsVisible Then
            If Not KeepPositionAfterClose Then
                ' MouseDragElementBehavior moves the popup through its RenderTransform. Clearing
                ' the transform here sends a dragged popup back to its laid-out position the next
                ' time it opens. KeepPositionAfterClose leaves it where the user dropped it.
                Me.ClearValue(RenderTransformProperty)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Eats a mouse button event. Add to a control that should not allow any mouse events to pass through.
    ''' </summary>
    Public Sub OnMaskMouseDown(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
        ' Handling the event keeps clicks on the mask from bubbling on to elements underneath.
        e.Handled = True        ' NOTE: can use to pass focus to the close button (if an event is NOT handled, the focus STAYS on the element) 
    End Sub

    ''' <summary>
    ''' For modality, locate the parent ViewBase, the Shell and the Shell's frame grid
    ''' </summary>
    Private Sub FindContentGrid()
        ' The walk runs only until the ShellFrameGrid has been found. After that, the ShellPage
        ' and the ViewBase found on that first successful walk are reused.
        If Me.m_ShellFrameGrid Is Nothing Then
            ' walk up visual chain to locate the ViewBase and ShellView holding grid (this grid is the ContentPanel parent in the Shell)
            Dim dp As DependencyObject = Me.Parent

            While (dp IsNot Nothing) AndAlso (Not TypeOf dp Is ShellPage)

                If (TypeOf dp Is ViewBase) Then
                    ' Each ViewBase passed on the way up overwrites the last, so m_ViewBase ends
                    ' as the outermost ViewBase below the shell.
                    m_ViewBase = CType(dp, ViewBase)
                End If

                Dim objParent As Object = System.Windows.Media.VisualTreeHelper.GetParent(CType(dp, FrameworkElement))
                If (objParent IsNot Nothing) Then
                    dp = CType(objParent, DependencyObject)
                Else
                    ' Reaching the visual root without a ShellPage leaves m_Shell and
                    ' m_ShellFrameGrid unset. Modal showing then skips the frame grid and nav bar
                    ' layering, and the next show walks the tree again.
                    Exit While
                End If
            End While

            If (dp IsNot Nothing) AndAlso (TypeOf dp Is ShellPage) Then
                m_Shell = CType(dp, ShellPage)
                Dim objShellFrameGrid As Object = m_Shell.FindName("ShellFrameGrid")
                If (objShellFrameGrid IsNot Nothing) Then
                    m_ShellFrameGrid = CType(objShellFrameGrid, FrameworkElement)
                End If
            End If
        End If
    End Sub

    Private Sub PopupWrapper_Unloaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Unloaded
        If Not m_CommentControl Is Nothing Then
            ' The comment panels live in the top-level grid, outside this control, so they are
            ' collapsed and taken out of it here. The dropped references mean a reloaded popup
            ' creates new panels.
            m_CommentControl.Visibility = Visibility.Collapsed
            UIElementHelper.RemoveFromTopLevelViewGrid(m_CommentControl)
            m_CommentControl = Nothing
        End If

        If Not m_ThreadedCommentsControl Is Nothing Then
            m_ThreadedCommentsControl.Visibility = Visibility.Collapsed
            UIElementHelper.RemoveFromTopLevelViewGrid(m_ThreadedCommentsControl)
            m_ThreadedCommentsControl = Nothing
        End If
    End Sub

    Private Sub HelpButton_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs)
        m_HelpButton = CType(sender, Button)
    End Sub

    Private Sub SetNavBarZIndex(ByVal bury As Boolean)

        ' Special processing for the code that handles multiple popups at once. In this scenario, the previous popup remains visible when a new modal popup appears
        If m_ViewBase IsNot Nothing And bury = False Then
            ' When a popup closes while another popup is still open, the navigation bar stays
            ' buried as long as any popup listed in the ViewBase's Popups is both shown and modal.
            ' This closing popup is not counted, because its ShowPopup attached value was already
            ' set to False at the top of the ShowPopup setter. That is why that setter must write
            ' the attached value before it calls this method.
            Dim modalPopupsThatAreVisible As Integer = m_ViewBase.Popups.Where(Function(p) Convert.ToBoolean(p.GetValue(PopupContainer.ShowPopupProperty)) And Convert.ToBoolean(p.GetValue(PopupContainer.IsModalProperty))).Count
            If modalPopupsThatAreVisible > 0 Then
                ' The shared validation summary is handed back to the first still-open modal
                ' popup. Only a Panel's first child is checked, which matches how
                ' PopupWrapper_Loaded picks the user control. A popup whose content is not a Panel
                ' leaves the summary's DataContext unchanged.
                Dim firstModalPopup As FrameworkElement = m_ViewBase.Popups.Where(Function(p) Convert.ToBoolean(p.GetValue(PopupContainer.ShowPopupProperty)) And Convert.ToBoolean(p.GetValue(PopupContainer.IsModalProperty))).FirstOrDefault
                If TypeOf firstModalPopup Is Panel Then
                    Dim firstContentInPanel As FrameworkElement = TryCast(CType(firstModalPopup, Panel).Children(0), FrameworkElement)
                    If m_PopupValidationErrorSummary IsNot Nothing AndAlso firstContentInPanel IsNot Nothing Then
                        m_PopupValidationErrorSummary.DataContext = firstContentInPanel.DataContext
                    End If
                End If
                ' Returning here also skips restoring the nav bar depths, so the last modal popup
                ' to close is the one that restores them.
                Return
            End If
        End If

        If (m_Shell IsNot Nothing) Then
            Dim iNavbarDepth As Integer
            Dim iNavbarToggleButtonDepth As Integer
            Dim frameworkElementNavBarDockingPanel As FrameworkElement = CType(m_Shell.FindName("NavBarDockingPanel"), FrameworkElement)
            Dim frameworkElementNavBarDockingPanelToggleButton As FrameworkElement = CType(m_Shell.FindName("NavBarDockingPanelToggleButton"), FrameworkElement)

            If (bury = True) Then
                ' Buried depths 3 and 2 sit below the ShellFrameGrid, which the ShowPopup setter
                ' raises to 10. Restored depths 97 and 5 put the nav bar back above it. Changing
                ' any of these numbers can let nav bar clicks through a modal overlay, or leave
                ' the nav bar hidden after close.
                iNavbarDepth = 3
                iNavbarToggleButtonDepth = 2
            Else
                iNavbarDepth = 97
                iNavbarToggleButtonDepth = 5
            End If

            ' Both named elements must exist in the shell. If either is missing, neither depth is
            ' changed.
            If ((frameworkElementNavBarDockingPanel IsNot Nothing) And (frameworkElementNavBarDockingPanelToggleButton IsNot Nothing)) Then
                frameworkElementNavBarDockingPanel.SetValue(Panel.ZIndexProperty, iNavbarDepth)
                frameworkElementNavBarDockingPanelToggleButton.SetValue(Panel.ZIndexProperty, iNavbarToggleButtonDepth)
            End If
        End If
    End Sub

    Private Sub PopupWrapper_KeyUp(sender As Object, e As KeyEventArgs)
        ' Escape closes the popup only without modifiers, and only while the X button is visible.
        ' A popup that hides its X button cannot be dismissed with Escape.
        If e.Key = Key.Escape And Keyboard.Modifiers = ModifierKeys.None Then
            If XButtonVisibility = Visibility.Visible Then
                ' The KeyUp handler is attached to both the HideButton and the ScrollViewer.
                ' Marking the event handled stops the outer handler from closing a second time
                ' while the event bubbles.
                e.Handled = True
                Dim closeButton As Button = UIExtentionMethods.GetNamedChild(Of Button)(Me, "HideButton")
                HideButton_Click(closeButton, Nothing)
            End If
        End If
    End Sub

    Private Sub SetFocusBackToDefaultElement()
        Dim parentViewBase As ViewBase = UIExtentionMethods.GetVisualParentOfDependencyObject(Of ViewBase)(Me)
        ' Focus returns to the nearest ViewBase above the popup, to its default or first input
        ' element.
        UIExtentionMethods.SetFocusToDefaultOrFirstIInputElement(parentViewBase, True)
    End Sub


#End Region

End Class
