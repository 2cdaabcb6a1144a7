' Provides a movable comment panel with a title and a plain-text comment, kept in step both ways
' with a rich text box. The panel can be hidden, maximized and restored, and raised above sibling
' panels of the same type. Maximizing swaps the visible outline shape, removes the drag behavior
' and the explicit size, and restoring puts them back from saved fields. Focus moves and rich text
' box height limits are queued from a background task back onto the UI thread. This lets them run
' after the current layout pass. The panel also collapses whenever its popup parent becomes
' hidden.
Imports System.Threading
Imports System.Threading.Tasks
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows.Interactivity
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports Microsoft.Expression.Interactivity.Layout

Public Class Comments
    Inherits UserControl

    Public Sub New()
        InitializeComponent()
        ' The drag behavior is attached at construction, so the panel can be dragged from the
        ' start. This single instance is kept in a field so maximize and restore can remove it and
        ' add it back.
        m_BehaviorCollection = Interaction.GetBehaviors(Me)
        m_MouseDragElememtBehavior = New MouseDragElementBehavior
        m_BehaviorCollection.Add(m_MouseDragElememtBehavior)

    End Sub

#Region " DependencyProperties "
    Public Shared ReadOnly TitleTextProperty As DependencyProperty = _
           DependencyProperty.Register("TitleText", GetType(String), GetType(Comments), _
           New FrameworkPropertyMetadata(String.Empty, _
                                         FrameworkPropertyMetadataOptions.AffectsRender, _
                                         New PropertyChangedCallback(AddressOf OnTitleTextPropertyChanged)))

    Public Property TitleText() As String
        Get
            Return CType(GetValue(TitleTextProperty), String)
        End Get
        Set(ByVal value As String)
            SetValue(TitleTextProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Shared callback required by the dependency property system; it forwards to the instance
    ''' method so subclasses can override the reaction.
    ''' </summary>
    Private Shared Sub OnTitleTextPropertyChanged(o As DependencyObject, e As DependencyPropertyChangedEventArgs)
        CType(o, Comments).OnTitleTextPropertyChanged(e)
    End Sub

    Protected Overridable Sub OnTitleTextPropertyChanged(ByVal e As DependencyPropertyChangedEventArgs)
        ' The new value goes straight into the label's content, so a Nothing title shows an empty
        ' label.
        CommentsTitleLabel.Content = e.NewValue
    End Sub

    Public Shared ReadOnly CommentTextProperty As DependencyProperty = _
           DependencyProperty.Register("CommentText", GetType(String), GetType(Comments), _
           New FrameworkPropertyMetadata(String.Empty, _
                                         FrameworkPropertyMetadataOptions.AffectsRender, _
                                         New PropertyChangedCallback(AddressOf OnCommentTextPropertyChanged)))

    Public Property CommentText() As String
        Get
            Return CType(GetValue(CommentTextProperty), String)
        End Get
        Set(ByVal value As String)
            SetValue(CommentTextProperty, value)
        End Set
    End Property

    Private Shared Sub OnCommentTextPropertyChanged(o As DependencyObject, e As DependencyPropertyChangedEventArgs)
        CType(o, Comments).OnCommentTextPropertyChanged(e)
    End Sub

    ''' <summary>
    ''' Shows the text in the box, unless it came from the box.
    ''' </summary>
    Protected Overridable Sub OnCommentTextPropertyChanged(ByVal e As DependencyPropertyChangedEventArgs)
        ' Coalescing Nothing to an empty string makes a Nothing value equal an empty box, so no
        ' rewrite happens. Skipping equal text also stops TextChanged from setting CommentText
        ' again in a loop.
        If RichTextEditor.GetPlainText(CommentsRichTextBox) <> If(CStr(e.NewValue), String.Empty) Then RichTextEditor.SetPlainText(CommentsRichTextBox, CStr(e.NewValue))
    End Sub

    Private Sub CommentsRichTextBox_TextChanged(sender As Object, e As TextChangedEventArgs)
        ' Each edit in the box pushes its plain text into CommentText, whose change callback then
        ' finds the text equal and leaves the box alone.
        CommentText = RichTextEditor.GetPlainText(CommentsRichTextBox)
    End Sub

    Public Shared ReadOnly CommentIsReadOnlyProperty As DependencyProperty = _
           DependencyProperty.Register("CommentIsReadOnly", GetType(Boolean), GetType(Comments), _
           New FrameworkPropertyMetadata(False, _
                                         FrameworkPropertyMetadataOptions.AffectsRender, Sub(d, e) SecurityBehaviors.OnCommentsIsReadOnlyChanged(d, EventArgs.Empty)))

    Public Property CommentIsReadOnly() As Boolean
        Get
            Return CType(GetValue(CommentIsReadOnlyProperty), Boolean)
        End Get
        Set(ByVal value As Boolean)
            SetValue(CommentIsReadOnlyProperty, value)
        End Set
    End Property

#End Region

#Region " Members "

#Region " Fields "
    Private m_MainGrid As Grid
    Private m_ContentScrollViewer As ScrollViewer
    Private m_ParentPanel As Panel
    Private m_MaxRestoreButton As Button
    ''' <summary>
    ''' Toggled on each maximize or restore click. Its value decides which branch the next click
    ''' takes.
    ''' </summary>
    Private m_IsMaximized As Boolean = False
    Private m_MaxButtonTooltip As String
    Private m_RestoreButtonTooltip As String
    ''' <summary>
    ''' Captured once, on the first maximize click when an explicit width exists, and reused on
    ''' every restore.
    ''' </summary>
    Private m_Width As Double?
    Private m_Height As Double?

    Private m_BehaviorCollection As BehaviorCollection
    Private m_MouseDragElememtBehavior As MouseDragElementBehavior
    ''' <summary>
    ''' Holds the grid's original transform so restore can put back the exact object replaced while
    ''' maximized.
    ''' </summary>
    Private m_MainGridRenderTransform As Transform

    Private m_StickyNoteNormal As Path
    Private m_StickyNoteMaximized As Path

    ''' <summary>
    ''' Subtracted from the control's ActualHeight to cap the rich text box, leaving room for the
    ''' rest of the layout. For example, a height of 400 gives a cap of 265 in normal mode.
    ''' </summary>
    Private ReadOnly m_RichTextBoxMaxHeightOffsetInNormalMode As Double = 135
    Private ReadOnly m_RichTextBoxMaxHeightOffsetInMaxMode As Double = 85
    Private m_PopupParent As PopupContainer
#End Region


#End Region

#Region " PopupParent "
    ''' <summary>
    ''' Swapping parents moves the visibility handler from the old parent to the new one.
    ''' </summary>
    Public Property PopupParent() As PopupContainer
        Get
            Return m_PopupParent
        End Get
        Set(ByVal value As PopupContainer)
            If m_PopupParent IsNot Nothing Then
                RemoveHandler m_PopupParent.IsVisibleChanged, AddressOf OnPopupParentIsVisibleChanged
            End If
            m_PopupParent = value

            If m_PopupParent IsNot Nothing Then
                ' Removing before adding keeps the handler from being attached twice if the same
                ' parent is assigned again.
                RemoveHandler m_PopupParent.IsVisibleChanged, AddressOf OnPopupParentIsVisibleChanged
                AddHandler m_PopupParent.IsVisibleChanged, AddressOf OnPopupParentIsVisibleChanged
            End If
        End Set
    End Property

    Public ReadOnly Property PopupParentZIndex() As Integer
        Get
            If m_PopupParent IsNot Nothing Then
                ' GetValue returns Object, and the implicit conversion yields the parent's
                ' Panel.ZIndex as an Integer.
                Return PopupParent.GetValue(Panel.ZIndexProperty)
            Else
                Return 0
            End If
        End Get
    End Property

    Private Sub OnPopupParentIsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        ' Only hides the panel; when the parent becomes visible again the panel stays collapsed
        ' until shown by other code.
        If IsVisible AndAlso m_PopupParent IsNot Nothing AndAlso Not m_PopupParent.IsVisible Then
            Visibility = Windows.Visibility.Collapsed
        End If
    End Sub

#End Region

#Region " Event Handlers "
    Private Sub ThreadedComments_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        m_MainGrid = FindName("PART_MainGrid")
        m_StickyNoteNormal = FindName("PART_StickyNote")
        m_StickyNoteMaximized = FindName("PART_StickyNoteMaximized")

        ' The grid's transform is saved only if the named part exists; otherwise restore has
        ' nothing to put back.
        If (m_MainGrid IsNot Nothing) Then
            m_MainGridRenderTransform = m_MainGrid.RenderTransform
        End If

        'Scroll to the top of the visible scroll extent
        ScrollToTop()
    End Sub

    Private Sub HideButton_Click(sender As Object, e As RoutedEventArgs)
        Visibility = Windows.Visibility.Collapsed
    End Sub

    Private Sub MaxRestoreButton_Click(sender As Object, e As RoutedEventArgs)
        Dim richTextBox As RichTextBox = FindEditableRichTextBox()
        If (m_MaxRestoreButton Is Nothing) Then
            m_MaxRestoreButton = CType(sender, Button)
            ' The tooltips are read once on the first click. The restore text is derived by
            ' swapping the word "Maximize" for "Restore", so text without that word gives both
            ' states the same tooltip.
            m_MaxButtonTooltip = m_MaxRestoreButton.GetValue(AdvancedToolTip.TextProperty)
            m_RestoreButtonTooltip = m_MaxButtonTooltip.Replace("Maximize", "Restore")

        End If

        If (m_MaxRestoreButton IsNot Nothing) Then
            ' WPF widths default to NaN, and NaN > 0 is false, so an auto-sized panel never
            ' captures a size.
            If Not m_Width.HasValue AndAlso Me.Width > 0 Then
                m_Width = Me.Width
                m_Height = Me.Height
            End If

            m_IsMaximized = Not m_IsMaximized

            If (m_IsMaximized) Then
                m_MaxRestoreButton.Style = Me.FindResource("RestoreButton")
                m_StickyNoteNormal.Visibility = Windows.Visibility.Collapsed
                m_StickyNoteMaximized.Visibility = Windows.Visibility.Visible
                ' Clearing the control's render transform drops any offset it carries. Giving the
                ' grid a fresh identity RotateTransform removes its rotation while maximized.
                Me.ClearValue(RenderTransformProperty)
                If m_MainGrid IsNot Nothing Then
                    m_MainGrid.RenderTransform = New System.Windows.Media.RotateTransform
                End If
                Me.ClearValue(WidthProperty)
                Me.ClearValue(HeightProperty)
                ' With the behaviors cleared, the maximized panel cannot be dragged until restore
                ' adds the drag behavior back.
                m_BehaviorCollection.Clear()

                If richTextBox IsNot Nothing Then
                    ' The smaller offset of 85 leaves the box more room. For example, an
                    ' ActualHeight of 600 yields a MaxHeight of 515, applied after a 100 ms delay.
                    SetRichTextBoxMaxHeight(richTextBox, m_RichTextBoxMaxHeightOffsetInMaxMode, 100)
                End If
                m_MaxRestoreButton.SetValue(AdvancedToolTip.TextProperty, m_RestoreButtonTooltip)
            Else
                m_MaxRestoreButton.Style = Me.FindResource("MaximizeButton")
                ' Without a captured size, the width and height stay unset.
                If m_Width.HasValue Then
                    Me.Width = m_Width
                    Me.Height = m_Height
                End If
                m_StickyNoteNormal.Visibility = Windows.Visibility.Visible
                m_StickyNoteMaximized.Visibility = Windows.Visibility.Collapsed
                ' Restores the grid transform saved on Loaded, so rotation lost while maximized
                ' comes back.
                m_MainGrid.RenderTransform = m_MainGridRenderTransform
                m_BehaviorCollection.Add(m_MouseDragElememtBehavior)

                If richTextBox IsNot Nothing Then
                    SetRichTextBoxMaxHeight(richTextBox, m_RichTextBoxMaxHeightOffsetInNormalMode, 100)
                End If
                m_MaxRestoreButton.SetValue(AdvancedToolTip.TextProperty, m_MaxButtonTooltip)
            End If
        End If

        ' Focus returns to the editor after either toggle, since clicking the button takes focus
        ' away.
        If richTextBox IsNot Nothing Then
            GiveFocusToRichTextBox(richTextBox)
        End If
    End Sub

    Private Sub Comments_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        If IsVisible Then
            SetFocusToCommentRichTextBox()
        End If
    End Sub

    Private Sub Comments_KeyUp(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyUp
        ' Escape with no modifiers first moves focus onward, so keyboard focus leaves the control
        ' before it collapses.
        If e.Key = Key.Escape And KeyBoard.Modifiers = ModifierKeys.None Then
            Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
            HideButton_Click(Nothing, Nothing)
            e.Handled = True
        ElseIf e.Key = Key.M And KeyBoard.Modifiers = (ModifierKeys.Control Or ModifierKeys.Alt) Then
            Dim minMaxButtonStackPanel As StackPanel = UIExtentionMethods.GetNamedChild(Of StackPanel)(Me, "PART_MinMaxButtonStackPanel")
            Dim maxRestoreButton As Button = UIExtentionMethods.GetNamedChild(Of Button)(minMaxButtonStackPanel, "PART_MaxRestoreButton")

            If maxRestoreButton IsNot Nothing Then
                ' Passing the found button as sender lets the click handler read its tooltip and
                ' set its style on first use.
                MaxRestoreButton_Click(maxRestoreButton, Nothing)
                e.Handled = True
            End If
        End If
    End Sub

    Private Sub Comments_IsVisibleChanged(sender As Object, e As System.Windows.DependencyPropertyChangedEventArgs) Handles Me.IsVisibleChanged
        If Me.IsVisible Then
            SetFocusToCommentRichTextBox()
        End If
    End Sub

    Private Sub CommentsControl_GotFocus(sender As Object, e As System.Windows.RoutedEventArgs)
        MakeControlTopmost()
    End Sub

    Private Sub Border_MouseDown(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs)
        MakeControlTopmost()
    End Sub

#End Region


#Region " Helper Methods "

    Private Sub MakeControlTopmost()
        ' Starts from the popup parent's z-index, or 0 when there is none, so panels sit above
        ' their popup.
        Dim maxChildZIndex As Integer = PopupParentZIndex

        Dim parent As Panel = TryCast(Me.Parent, Panel)
        If parent IsNot Nothing Then
            ' Adding the child count sets a ceiling above the popup. For example, popup z-index 5
            ' with 3 children gives 8; this panel gets 9, and any same-type sibling above 8, such
            ' as one left at 9, drops to 7.
            maxChildZIndex = maxChildZIndex + parent.Children.Count

            For Each child As UIElement In parent.Children
                ' Only siblings of exactly this runtime type are adjusted; other children keep
                ' their z-index.
                If child.GetType() Is Me.GetType() Then
                    If child Is Me Then
                        Me.SetValue(Panel.ZIndexProperty, maxChildZIndex + 1)
                    Else
                        Dim currentZindex As Integer = child.GetValue(Panel.ZIndexProperty)
                        If currentZindex > maxChildZIndex Then
                            child.SetValue(Panel.ZIndexProperty, maxChildZIndex - 1)
                        End If
                    End If
                End If
            Next
        End If
    End Sub

    Private Sub SetFocusToCommentRichTextBox()
        ' The context is captured on the calling UI thread, because inside the task
        ' SynchronizationContext.Current belongs to the worker. Post then queues the focus call
        ' back onto the UI thread.
        Dim syncContext As SynchronizationContext = SynchronizationContext.Current
        Task.Factory.StartNew(
            Sub()
                syncContext.Post(Sub(rtb)
                                     Dim richTextBox As RichTextBox = rtb
                                     Keyboard.Focus(richTextBox)
                                 End Sub, CommentsRichTextBox)
            End Sub)
    End Sub

    Private Function FindEditableRichTextBox() As RichTextBox
        ' FindName searches this control's XAML name scope and returns Nothing if no element has
        ' that name.
        Dim richTextBox As RichTextBox = FindName("CommentsRichTextBox")
        Return richTextBox
    End Function

    Private Sub GiveFocusToRichTextBox(ByVal richTextBox As RichTextBox, Optional delayInMilliseconds As Integer = 0)
        If (richTextBox Is Nothing) Then
            Return
        End If

        Task.Factory.StartNew(
            Sub()
                If delayInMilliseconds > 0 Then
                    Thread.Sleep(delayInMilliseconds)
                End If
                ' Invoke blocks the worker until focus is set; the optional delay lets layout or
                ' visibility changes settle first.
                Application.Current.Dispatcher.Invoke(Sub()
                                                          Keyboard.Focus(richTextBox)
                                                      End Sub)
            End Sub)

    End Sub

    Private Sub SetRichTextBoxMaxHeight(ByVal offset As Double, Optional delayInMilliseconds As Integer = 0)
        Task.Factory.StartNew(
            Sub()
                If delayInMilliseconds > 0 Then
                    Thread.Sleep(delayInMilliseconds)
                End If

                Application.Current.Dispatcher.Invoke(
                    Sub()
                        Dim richTextBox As RichTextBox = FindEditableRichTextBox()
                        If richTextBox IsNot Nothing Then
                            ' The cap is computed from ActualHeight at the moment the queued call
                            ' runs, after any delay, not when the method is called.
                            richTextBox.MaxHeight = ActualHeight - offset
                        End If
                    End Sub)
            End Sub)
    End Sub

    Private Sub SetRichTextBoxMaxHeight(ByVal richTextBox As RichTextBox, ByVal offset As Double, Optional delayInMilliseconds As Integer = 0)
        If (richTextBox Is Nothing) Then
            Return
        End If

        Task.Factory.StartNew(
            Sub()
                If delayInMilliseconds > 0 Then
                    Thread.Sleep(delayInMilliseconds)
                End If

                ' BeginInvoke queues the update without blocking the worker. ActualHeight is read
                ' when the update runs, so it reflects the size after the toggle once layout has
                ' run.
                Application.Current.Dispatcher.BeginInvoke(
                    Sub()
                        richTextBox.MaxHeight = ActualHeight - offset
                    End Sub)
            End Sub)
    End Sub

    Private Sub ResetMaxHeightOfEditableRichTextBox()
        Dim richTextBox As RichTextBox = FindEditableRichTextBox()
        If (richTextBox IsNot Nothing) Then
            ' Clearing the value instead of setting a number lets the box fall back to its default
            ' or styled MaxHeight.
            richTextBox.ClearValue(MaxHeightProperty)
        End If
    End Sub


    Private Sub ScrollToTop(Optional isAsync As Boolean = False)
        ' Nothing happens when no scroll viewer has been stored. The async form queues the scroll
        ' so it runs after pending layout work on the dispatcher.
        If (m_ContentScrollViewer IsNot Nothing) Then
            If isAsync Then
                Application.Current.Dispatcher.BeginInvoke(Sub()
                                                               m_ContentScrollViewer.ScrollToHome()
                                                           End Sub)
            Else
                m_ContentScrollViewer.ScrollToHome()
            End If
        End If
    End Sub

#End Region 'Helper methods'


End Class
