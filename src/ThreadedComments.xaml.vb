Imports System
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media
Imports System.Windows.Input
Imports System.Windows.Interactivity
Imports System.Windows.Shapes
Imports System.Runtime.CompilerServices
Imports System.Threading
Imports System.Threading.Tasks
Imports System.Collections.Generic
Imports System.ComponentModel
Imports Tormevo.Clinic.ViewModel


''' <summary>
''' Interaction logic for ThreadedComments.xaml
''' </summary>
Public Partial Class ThreadedComments
  Inherits UserControl

  Public Sub New()
    MyBase.New()

    InitializeComponent()

    ' The drag behavior is kept in a field so that it can be put back after maximizing clears
    ' the behavior collection, and restoring does not create a new one.
    m_BehaviorCollection = System.Windows.Interactivity.Interaction.GetBehaviors(Me)

    m_MouseDragElememtBehavior = New Microsoft.Expression.Interactivity.Layout.MouseDragElementBehavior()

    m_BehaviorCollection.Add(m_MouseDragElememtBehavior)

    MessageBoxPresenter.Attach()
  End Sub
#Region "Class Members"
  Private m_MainGrid As Grid
  Private m_ContentScrollViewer As ScrollViewer
  Private m_ItemsPanel As Panel

  Private m_ViewBase As ViewBase
  Private m_ViewBaseViewModel As ViewModelBase

  Private m_ParentPanel As Panel

  Private m_ThreadedCommentVM As ViewModel.ThreadedComments

  Private m_MaxRestoreButton As Button
  Private m_IsMaximized As Boolean = False
  Private m_MaxButtonTooltip As String
  Private m_RestoreButtonTooltip As String
  Private m_Width As Double?
  Private m_Height As Double?
  Private m_BehaviorCollection As BehaviorCollection

  Private m_MouseDragElememtBehavior As Microsoft.Expression.Interactivity.Layout.MouseDragElementBehavior

  Private m_MainGridRenderTransform As Transform
  Private m_StickyNoteNormal As Shapes.Path
  Private m_StickyNoteMaximized As Shapes.Path

  ''' <summary>
  ''' The editor's MaxHeight is set to the control's ActualHeight minus this offset. For example,
  ''' at an ActualHeight of 400 the editor gets a MaxHeight of 400 - 135 = 265 in normal mode.
  ''' </summary>
  Private ReadOnly m_RichTextEditorMaxHeightOffsetInNormalMode As Double = 135
  ''' <summary>
  ''' The offset is smaller when maximized. For example, at an ActualHeight of 600 the editor gets
  ''' a MaxHeight of 600 - 85 = 515.
  ''' </summary>
  Private ReadOnly m_RichTextEditorMaxHeightOffsetInMaxMode As Double = 85

  Private m_PopupParent As PopupContainer
#End Region


#Region "Public Properties"

  ''' <summary>
  ''' Defines the Title dependency property
  ''' </summary>
  Public Shared ReadOnly TitleProperty As DependencyProperty = _
    DependencyProperty.Register("Title", GetType(Object), GetType(ThreadedComments))
  ''' <summary>
  ''' Gets or sets the title of this form.
  ''' </summary>
  Public Property Title() As Object
    Get
      Return Me.GetValue(TitleProperty)
    End Get
    Set(ByVal value As Object)
      Me.SetValue(TitleProperty, value)
    End Set
  End Property

  ''' <summary>
  ''' Defines the IsReadOnly dependency property.
  ''' </summary>
  Public Shared ReadOnly IsReadOnlyProperty As DependencyProperty = DependencyProperty.Register("IsReadOnly", GetType(Boolean), GetType(ThreadedComments), New FrameworkPropertyMetadata(False, FrameworkPropertyMetadataOptions.AffectsRender, AddressOf OnIsReadOnlyPropertyChanged))
  ''' <summary>
  ''' Gets or sets whether or not this control is read only.
  ''' </summary>
  Public Property IsReadOnly() As Boolean
    Get
      Return CBool(GetValue(IsReadOnlyProperty))
    End Get
    Set(ByVal value As Boolean)
      SetValue(IsReadOnlyProperty, value)
    End Set
  End Property
  ''' <summary>
  ''' Handles changed behavior when the IsReadOnly property is changed.
  ''' </summary>
  Private Shared Sub OnIsReadOnlyPropertyChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
    ' The value is cast to ThreadedComments because this callback is registered only on the
    ' IsReadOnly property of this class.
    CType(d, ThreadedComments).OnIsReadOnlyPropertyChanged(e)
  End Sub
  ''' <summary>
  ''' Handles changed behavior when the IsReadOnly property is changed.
  ''' </summary>
  Private Sub OnIsReadOnlyPropertyChanged(e As DependencyPropertyChangedEventArgs)
    SecurityBehaviors.OnThreadedCommentsIsReadOnlyChanged(Me, EventArgs.Empty)
    ' Only a change to read-only takes the edited comment out of edit mode. A change back to
    ' editable leaves the items as they are.
    If CBool(e.NewValue) Then
      If m_ThreadedCommentVM IsNot Nothing Then
        m_ThreadedCommentVM.MoveCurrentCommentItemOutOfEditMode()
      End If
    End If
  End Sub

  ''' <summary>
  ''' Defines the AddButtonVisible dependency property.
  ''' </summary>
  Public Shared ReadOnly AddButtonVisibleProperty As DependencyProperty = DependencyProperty.Register("AddButtonVisible", GetType(Boolean), GetType(ThreadedComments), New FrameworkPropertyMetadata(True, FrameworkPropertyMetadataOptions.AffectsRender))
  ''' <summary>
  ''' Gets or sets whether or not the Add comment button is visible or not.
  ''' </summary>
  Public Property AddButtonVisible() As Boolean
    Get
      Return CBool(GetValue(AddButtonVisibleProperty))
    End Get
    Set(ByVal value As Boolean)
      SetValue(AddButtonVisibleProperty, value)
    End Set
  End Property

  ''' <summary>
  ''' The CommentButton style watches this flag and disables every comment button while it is
  ''' True. The control itself stays enabled.
  ''' </summary>
  Public Shared ReadOnly IsDeletingCommentProperty As DependencyProperty = _
DependencyProperty.Register("IsDeletingComment", GetType(Boolean), GetType(ThreadedComments), _
New FrameworkPropertyMetadata(False))
  Public Property IsDeletingComment() As Boolean
    Get
      Return CBool(Me.GetValue(IsDeletingCommentProperty))
    End Get
    Set(ByVal value As Boolean)
      Me.SetValue(IsDeletingCommentProperty, value)
    End Set
  End Property
#End Region

#Region "Popup Parent"

  ''' <summary>
  ''' Popup (PopupContainer) that has embedded ThreadedComments UC is assigned to this property by the PopupContainer that embeds ThreadedComments UC
  ''' We then use popup onw properties in ThreadedComments code
  ''' </summary>
  Public Property PopupParent As PopupContainer
    Get
      Return m_PopupParent
    End Get
    Set(ByVal value As PopupContainer)
      If m_PopupParent IsNot Nothing Then
        RemoveHandler m_PopupParent.IsVisibleChanged, AddressOf OnPopupParentIsVisibleChanged
      End If
      m_PopupParent = value

      If m_PopupParent IsNot Nothing Then
        ' The handler is removed before it is added, so assigning the same popup more than once
        ' still leaves a single handler on it.
        RemoveHandler m_PopupParent.IsVisibleChanged, AddressOf OnPopupParentIsVisibleChanged
        AddHandler m_PopupParent.IsVisibleChanged, AddressOf OnPopupParentIsVisibleChanged
      End If
    End Set
  End Property

  ''' <summary>
  ''' Gets zindex of the popup parent (PopupContainer) so that ThreadedComments UC is displayed zIndex on top of Popup
  ''' </summary>
  Public ReadOnly Property PopupParentZIndex As Integer
    Get
      If m_PopupParent IsNot Nothing Then
        ' The popup's Canvas.ZIndex is the base for MakeControlTopmost. Without a popup parent
        ' the base is 0.
        Return CInt(PopupParent.GetValue(Canvas.ZIndexProperty))
      Else
        Return 0
      End If
    End Get
  End Property

  Private Sub OnPopupParentIsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
    ' The comments are collapsed only when they are visible and the popup has just become
    ' hidden. Showing the popup again does not show them.
    If IsVisible AndAlso m_PopupParent IsNot Nothing AndAlso Not m_PopupParent.IsVisible Then
      Visibility = Windows.Visibility.Collapsed
    End If
  End Sub
#End Region ' Popup Parent

  ''' <summary>
  ''' ThreadedComments is part of BO, therefore BOs viewmodel is always in its parents UserControl Grid or Panel (eg Soc or SSC)
  ''' </summary>
  Private ReadOnly Property ViewBaseViewModel() As ViewModelBase
    Get
      ' The view model is found once and cached. DataContextChanged clears the cache. The
      ' ViewBase's DataContext must be a ViewModelBase or Nothing, or the CType throws.
      If m_ViewBaseViewModel Is Nothing Then
        If m_ViewBase Is Nothing Then
          'Find the parent ViewBase instance in the visual tree.
          m_ViewBase = UIExtentionMethods.GetVisualParent(Of ViewBase)(Me)
        End If

        If m_ViewBase IsNot Nothing Then
          m_ViewBaseViewModel = CType(m_ViewBase.DataContext, ViewModelBase)
        End If

      End If

      Return m_ViewBaseViewModel
    End Get
  End Property

  Private ReadOnly Property ParentPanel() As Panel
    Get
      If m_ParentPanel Is Nothing Then
        ' This is Nothing when the parent is not a Panel. Callers then treat the control as
        ' standalone.
        m_ParentPanel = TryCast(Me.Parent, Panel)
      End If

      Return m_ParentPanel
    End Get

  End Property

  ''' <summary>
  ''' Template parts are looked up on Loaded, after the ItemsControl template has been applied. A
  ''' part that is not found leaves its field as Nothing.
  ''' </summary>
  Private Sub ThreadedComments_Loaded(sender As Object, e As RoutedEventArgs) Handles CommentItemsControl.Loaded
    m_ContentScrollViewer = CType(CommentItemsControl.Template.FindName("PART_ContentScrollViewer", CommentItemsControl), ScrollViewer)

    m_ItemsPanel = CType(CommentItemsControl.Template.FindName("PART_ItemsPanel", CommentItemsControl), Panel)

    m_MainGrid = CType(CommentItemsControl.Template.FindName("PART_MainGrid", CommentItemsControl), Grid)

    m_StickyNoteNormal = CType(CommentItemsControl.Template.FindName("PART_StickyNote", CommentItemsControl), Path)
    m_StickyNoteMaximized = CType(CommentItemsControl.Template.FindName("PART_StickyNoteMaximized", CommentItemsControl), Path)
    If m_MainGrid IsNot Nothing Then
      ' The template's own TranslateTransform is kept so that restoring from maximized can put
      ' it back in place of the RotateTransform.
      m_MainGridRenderTransform = m_MainGrid.RenderTransform
    End If

    Me.ScrollToTop()
  End Sub


  Private Sub ThreadedComments_DataContextChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Me.DataContextChanged
    m_ThreadedCommentVM = TryCast(DataContext, ViewModel.ThreadedComments)
    ' The cached view model and parent panel are cleared because a new DataContext may come with
    ' a different place in the tree.
    m_ViewBaseViewModel = Nothing
    m_ParentPanel = Nothing
  End Sub

  Private Sub ThreadedComments_GotFocus(sender As Object, e As RoutedEventArgs) Handles Me.GotFocus
    MakeControlTopmost()
  End Sub

#Region "Handling Visibility of ThreadedComments Control"
  Private Sub ThreadedComments_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Me.IsVisibleChanged
    If Me.IsVisible Then
      ' Showing the control starts a new comment only when neither IsReadOnly nor the group
      ' security setting makes it read-only.
      If Not Me.IsReadOnly AndAlso Not CBool(Me.GetValue(SecurityBehaviors.GroupReadOnlyProperty)) Then
        ' A new comment is added only when no item is already in edit mode. Otherwise the
        ' existing editor gets focus instead.
        Dim shouldAddComment As Boolean = If(m_ThreadedCommentVM IsNot Nothing, Not m_ThreadedCommentVM.CommentItems.Any(Function(c) c.IsInEditMode), False)
        If shouldAddComment Then
          ScrollToTop()
          'Execute the add comand, the new CommentItem will automatically be in edit mode.
          m_ThreadedCommentVM.AddCommand.Execute(Nothing)
        Else
          GiveFocusToRichTextBox(FindEditableRichTextBox())
        End If
      End If
    Else
      If m_ThreadedCommentVM IsNot Nothing Then
        ' Remove the last empty comment.
        m_ThreadedCommentVM.RemoveEmptyComment()
      End If
      ScrollToTop()
    End If

  End Sub

#End Region

#Region "Handling the pressing of the Crtl + m or Escape"
  Private Sub ThreadedComments_KeyUp(sender As Object, e As KeyEventArgs) Handles Me.KeyUp
    'Escape to hide, Ctrl + Alt + m to maximize or restore the UC
    If e.Key = Key.Escape And Keyboard.Modifiers = ModifierKeys.None Then
      ' Focus moves to the next element before the control collapses, so keyboard focus does not
      ' stay inside a hidden control.
      Me.MoveFocus(New System.Windows.Input.TraversalRequest(System.Windows.Input.FocusNavigationDirection.[Next]))
      HideButton_Click(Nothing, Nothing)
      e.Handled = True
    End If

    If e.Key = Key.M And Keyboard.Modifiers = (ModifierKeys.Alt Or ModifierKeys.Control) Then
      Dim stackPanel As StackPanel = Me.GetNamedChild(Of StackPanel)("PART_MinMaxButtonStackPanel")
      ' The button is passed as the sender because MaxRestoreButton_Click caches its sender as
      ' the max/restore button on the first call.
      Dim maxButton As Button = stackPanel.GetNamedChild(Of Button)("PART_MaxRestoreButton")
      If maxButton IsNot Nothing Then
        MaxRestoreButton_Click(maxButton, Nothing)
        e.Handled = True
      End If
    End If

  End Sub
  ''' <summary>
  ''' Give focus to the editable CommentItem's RichTextBox.
  ''' </summary>
  ''' <param name="sender"></param>
  ''' <param name="e"></param>
  ''' <remarks></remarks>
  Private Sub CommentRichTextEditor_RichTextBoxLoaded(sender As Object, e As RoutedEventArgs)
    Dim rte As RichTextEditor = CType(sender, RichTextEditor)
    If rte IsNot Nothing Then
      'Exit if IsReadOnly is True
      If Not rte.IsReadOnly Then
        If Not CBool(rte.GetValue(SecurityBehaviors.GroupReadOnlyProperty)) Then
          GiveFocusToRichTextBox(rte.RichTextBox)
        End If
      End If
    End If
  End Sub
  ''' <summary>
  ''' Save the edited comment after each character is entered.
  ''' The comment is not saved if it's being added for the first time and
  ''' not saved if it is the same text as the previous comment.
  ''' </summary>
  ''' <param name="sender"></param>
  ''' <param name="e"></param>
  ''' <remarks></remarks>
  Private Sub CommentRichTextEditor_RichTextBoxTextChanged(sender As Object, e As RoutedEventArgs)
    Dim rte As RichTextEditor = CType(sender, RichTextEditor)
    If rte IsNot Nothing Then
      'Exit if IsReadOnly is True
      If Not rte.IsReadOnly Then
        If Not CBool(rte.GetValue(SecurityBehaviors.GroupReadOnlyProperty)) Then
          If rte.DataContext IsNot Nothing Then
            Dim commentItem As CommentItem = TryCast(rte.DataContext, CommentItem)
            ' Autosave needs all three conditions: the item is in edit mode, it is not new, and
            ' its text differs from the previous text.
            If commentItem IsNot Nothing AndAlso commentItem.IsInEditMode AndAlso _
                    Not commentItem.IsNew AndAlso Not commentItem.IsCommentTextSameAsPrevious Then
              ' Don't auto save the comment if it's being added for the first time or
              ' the comment is the same as the previous comment.
              commentItem.Save()
            End If
          End If
        End If
      End If
    End If
  End Sub

#End Region

#Region "Button Click Events"
  Private Sub AddButton_Click(sender As Object, e As RoutedEventArgs)
    ResetMaxHeightOfEditableRichTextEditor()

    'Move the current edited CommentItem out of edit mode.
    'This will cause the current edited CommentItem to save its comments.
    If m_ThreadedCommentVM IsNot Nothing Then
      m_ThreadedCommentVM.MoveCurrentCommentItemOutOfEditMode()
    End If

    ScrollToTop()

    'Set the new editable RichTextEditor's MaxHeight to be lower so the min and toolbar icons are shown
    If m_IsMaximized Then
      SetRichTextEditorMaxHeight(m_RichTextEditorMaxHeightOffsetInMaxMode, 100) 'This is so we can apply the new MaxHeight to the newly created RichTextEditor
    End If

  End Sub

  ''' <summary>
  ''' Toggle between Maximize and Restore.
  ''' It resizes the ThreadedComments control.
  ''' </summary>
  ''' <param name="sender"></param>
  ''' <param name="e"></param>
  ''' <remarks></remarks>
  Private Sub MaxRestoreButton_Click(sender As Object, e As RoutedEventArgs)

    Dim rte As RichTextEditor = FindEditableRichTextEditor()

    If m_MaxRestoreButton Is Nothing Then
      ' The button and both tooltips are cached on the first call, so the first caller must pass
      ' the real button as the sender. For example, "Maximize" becomes "Restore".
      m_MaxRestoreButton = CType(sender, Button)
      m_MaxButtonTooltip = CType(m_MaxRestoreButton.GetValue(AdvancedToolTip.TextProperty), String)
      m_RestoreButtonTooltip = m_MaxButtonTooltip.Replace("Maximize", "Restore")
    End If

    If m_MaxRestoreButton IsNot Nothing Then
      'Before enlarging the comments control get the original height and width so that when we restore it, we set it back to the original size.
      'As the child Comment items get populated, the page becomes longer on the vertical axis, therefore we need to make sure, we only capture the height of the ThreadedComments UC once, because of the problem associated with vertical axis being extended.

      If Not m_Width.HasValue AndAlso Me.Width > 0 Then
        m_Width = Me.Width
        m_Height = Me.Height
      End If

      'Toggle the property that controls the minimized/maximized state.
      m_IsMaximized = Not m_IsMaximized
      If m_IsMaximized Then
        'Now we are in the maximized state.
        m_MaxRestoreButton.Style = CType(Me.FindResource("RestoreButton"), Style)

        m_StickyNoteNormal.Visibility = Windows.Visibility.Collapsed
        m_StickyNoteMaximized.Visibility = Windows.Visibility.Visible
        'Ensure that the control is "centered" when maximized
        Me.ClearValue(Grid.RenderTransformProperty)
        If m_MainGrid IsNot Nothing Then
          m_MainGrid.RenderTransform = New RotateTransform()
        End If

        ' Clearing the explicit size lets the control fill the space its parent gives it.
        Me.ClearValue(FrameworkElement.WidthProperty)
        Me.ClearValue(FrameworkElement.HeightProperty)

        'Required to stop dragging if in maximized mode
        m_BehaviorCollection.Clear()

        'Set the new editable RichTextEditor's MaxHeight to be lower so the min and toolbar icons are shown
        If rte IsNot Nothing Then
          ' The 100 ms delay lets layout update ActualHeight before the MaxHeight is computed
          ' from it.
          SetRichTextEditorMaxHeight(rte, m_RichTextEditorMaxHeightOffsetInMaxMode, 100) 'This is so we can apply the new MaxHeight to the newly created RichTextEditor
        End If

        m_MaxRestoreButton.SetValue(AdvancedToolTip.TextProperty, m_RestoreButtonTooltip)
      Else
        'Now we are in the minimized (restored) state.
        m_MaxRestoreButton.Style = CType(Me.FindResource("MaximizeButton"), Style)

        If m_Width.HasValue Then
          'Before restoring the size of the comments control set it back to the original width/height.
          Me.Width = m_Width.Value
          Me.Height = m_Height.Value
        End If

        m_StickyNoteNormal.Visibility = Windows.Visibility.Visible
        m_StickyNoteMaximized.Visibility = Windows.Visibility.Collapsed

        ' The TranslateTransform captured on Loaded is put back. m_MainGrid must not be
        ' Nothing at this point.
        m_MainGrid.RenderTransform = m_MainGridRenderTransform

        ' The same behavior instance that was removed on maximize is added back.
        m_BehaviorCollection.Add(m_MouseDragElememtBehavior) 'Restore draggable feature

        If rte IsNot Nothing Then
          SetRichTextEditorMaxHeight(rte, m_RichTextEditorMaxHeightOffsetInNormalMode, 100)
        End If

        m_MaxRestoreButton.SetValue(AdvancedToolTip.TextProperty, m_MaxButtonTooltip)
      End If

    End If

    If rte IsNot Nothing Then
      GiveFocusToRichTextBox(rte.RichTextBox)
    End If
  End Sub

  Private Sub HideButton_Click(sender As Object, e As RoutedEventArgs)
    Me.Visibility = System.Windows.Visibility.Collapsed

    If m_ThreadedCommentVM IsNot Nothing Then
      'Let the view model know that the hide button was clicked.
      m_ThreadedCommentVM.OnHideButtonClicked(Me, Nothing)

      ' SingleOrDefault throws when more than one item is in edit mode. At most one item may be
      ' in edit mode at a time.
      Dim commentItem As Clinic.ViewModel.CommentItem = m_ThreadedCommentVM.CommentItems.SingleOrDefault(Function(c) c.IsInEditMode)
      If commentItem IsNot Nothing AndAlso Not commentItem.IsCommentTextSameAsPrevious Then
        commentItem.Save()
      End If
    End If

  End Sub

  ''' <summary>
  ''' Give the CommentItem's RichTextBox control focus.
  ''' </summary>
  ''' <param name="sender"></param>
  ''' <param name="e"></param>
  ''' <remarks></remarks>
  Private Sub EditButton_Click(sender As Object, e As RoutedEventArgs)
    ResetMaxHeightOfEditableRichTextEditor()

    ' e.Source is the Edit button inside the item template. The item's Grid holds both that
    ' button and its RichTextEditor.
    Dim button As Button = CType(e.Source, Button)
    If button IsNot Nothing Then
      'Get the parent grid of the CommentItem.
      Dim grid As Grid = UIExtentionMethods.GetLogicalParent(Of Grid)(button)
      If grid IsNot Nothing Then
        Dim richTextEditor As RichTextEditor = grid.GetVisualChild(Of RichTextEditor)
        GiveFocusToRichTextBox(richTextEditor.RichTextBox)

        'Set the new editable RichTextEditor's MaxHeight to be lower so the min and toolbar icons are shown
        If m_IsMaximized Then
          SetRichTextEditorMaxHeight(richTextEditor, m_RichTextEditorMaxHeightOffsetInMaxMode, 100) 'This is so we can apply the new MaxHeight to the newly created RichTextEditor
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' Delete the selected comment.
  ''' </summary>
  ''' <param name="sender"></param>
  ''' <param name="e"></param>
  ''' <remarks></remarks>
  Private Sub DeleteButton_Click(sender As Object, e As RoutedEventArgs)
    Dim button As Button = CType(e.Source, Button)
    If button IsNot Nothing Then

      If ViewBaseViewModel IsNot Nothing Then
        Dim commentItem As Clinic.ViewModel.CommentItem = Nothing
        ' The Delete button's CommandParameter must be a CommentItem.
        Dim selectedCommentItem As Clinic.ViewModel.CommentItem = CType(button.CommandParameter, Clinic.ViewModel.CommentItem)
        Dim commentDate As String = String.Empty
        If selectedCommentItem IsNot Nothing Then

          If m_ThreadedCommentVM IsNot Nothing Then
            'Save the current edited comment item (if any) to current comment items
            commentItem = m_ThreadedCommentVM.CommentItems.SingleOrDefault(Function(c) c IsNot Nothing AndAlso c.IsInEditMode)
            If commentItem IsNot Nothing Then
              ResetMaxHeightOfEditableRichTextEditor()

              If selectedCommentItem IsNot commentItem Then
                'Save the current edited comment item (if any) to current comment items
                m_ThreadedCommentVM.MoveCurrentCommentItemOutOfEditMode()
              Else
                'The user is attempting to delete the current edited comment item so there is no need to save the current edited comment item. 
                m_ThreadedCommentVM.MoveCommentItemOutOfEditModeWithoutSave(commentItem)
              End If
            End If
          End If


          ' The date and time are formatted as short strings in the current culture and inserted
          ' into the prompt text.
          commentDate = " dated " & selectedCommentItem.CommentDate.ToShortDateString & " at " & selectedCommentItem.CommentDate.ToShortTimeString

          'Disable button click temporarily 
          Dim _ButtonCommand As ICommand = button.Command
          ' Clearing the command makes further clicks on this button do nothing while the prompt
          ' is open. OnDeleteMessageBoxClosed puts the command back.
          button.Command = Nothing
          Dim itemTuple As Tuple(Of Button, ICommand, CommentItem) = New Tuple(Of Button, ICommand, CommentItem)(button, _ButtonCommand, commentItem)

          'HACKS because the Deletion delegate relies on which command to execute is get from y Clicked Event when using EventToCommand 
          If selectedCommentItem.IsNew AndAlso String.IsNullOrWhiteSpace(selectedCommentItem.PreviousCommentText) Then
            OnDeleteMessageBoxClosed(New Clinic.ViewModel.MessageBoxButtonPressedEventArgs(MessageBoxResult.Yes, itemTuple))
            Return
          End If

          m_ViewBaseViewModel.ShowMessageBox(CType(String.Format(StringTable.ThreadedComments.MessageBoxPrompt.DeleteMessage, commentDate), String), StringTable.ThreadedComments.MessageBoxPrompt.DeleteMessageTitle, MessageBoxButton.YesNo, MessageBoxImage.Question, itemTuple,
                              AddressOf OnDeleteMessageBoxClosed, False, False)

          ' Comment buttons stay disabled until OnDeleteMessageBoxClosed clears the flag again.
          DisableThreadedCommentControl(True)

        End If
      End If
    End If
  End Sub

  Private Sub OnDeleteMessageBoxClosed(e As Clinic.ViewModel.MessageBoxButtonPressedEventArgs)
    ' Enable button click 
    DisableThreadedCommentControl(False)

    Dim button As Button = Nothing
    Dim commentItem As CommentItem = Nothing
    Dim passedTuple As Tuple(Of Button, ICommand, CommentItem) = CType(e.PassedParameter, Tuple(Of Button, ICommand, CommentItem))
    If passedTuple IsNot Nothing Then
      button = passedTuple.Item1
      If button IsNot Nothing Then
        ' The command must be restored before the Yes branch below, because that branch executes
        ' button.Command.
        button.Command = passedTuple.Item2
        Dim buttonVisualParentAsPanel As Grid = UIExtentionMethods.GetVisualParent(Of Grid)(button)
        buttonVisualParentAsPanel.IsEnabled = True
      End If

      commentItem = passedTuple.Item3

    End If ' passedTuple IsNot Nothing

    ' On Yes, the delete command runs with the item that was stored as the button's
    ' CommandParameter.
    If e.Result = MessageBoxResult.Yes Then ' yes button pressed
      If button IsNot Nothing AndAlso button.Command IsNot Nothing Then
        button.Command.Execute(button.CommandParameter)
      End If
    Else ' NO button pressed
      If commentItem IsNot Nothing Then
        If m_ThreadedCommentVM IsNot Nothing Then
          ' On No, the item that was in edit mode before the delete click goes back into edit
          ' mode.
          m_ThreadedCommentVM.EditCommand.Execute(commentItem)
          ' Give focus back to the old edited comment item (the one that was clicked to be deleted).
          GiveFocusToRichTextBox(FindEditableRichTextBox())
        End If
      End If
    End If


  End Sub

#End Region
#Region "Private Methods"

  Private Sub MakeControlTopmost()

    ' The base ZIndex is the popup's ZIndex plus the number of siblings. For example, a popup
    ' ZIndex of 10 with 3 children gives a base of 13. This control then gets 14, and another
    ' ThreadedComments at 14 drops to 12.
    Dim maxLevelOfZIndex As Integer = Me.PopupParentZIndex

    If ParentPanel IsNot Nothing Then
      maxLevelOfZIndex += m_ParentPanel.Children.Count
      For Each uieController As UIElement In m_ParentPanel.Children
        ' Only sibling ThreadedComments controls are compared, and other element types keep
        ' their ZIndex.
        If uieController.GetType Is Me.GetType Then ' this is HACKS; but I don't know how to assign DataContext to this object any other way

          If uieController Is Me Then
            Me.SetValue(Canvas.ZIndexProperty, maxLevelOfZIndex + 1)
          Else
            Dim controlsCurrentLevelOfZIndex As Integer = DirectCast(uieController.GetValue(Canvas.ZIndexProperty), Integer)
            If controlsCurrentLevelOfZIndex > maxLevelOfZIndex Then
              uieController.SetValue(Canvas.ZIndexProperty, maxLevelOfZIndex - 1)
            End If
          End If

        End If
      Next
    End If
  End Sub

  Private Function FindEditableRichTextBox() As RichTextBox
    Dim rte As RichTextEditor = FindEditableRichTextEditor()

    If rte IsNot Nothing Then
      Return rte.RichTextBox
    End If

    Return Nothing
  End Function

  Private Function FindEditableRichTextEditor() As RichTextEditor
    Dim richTextEditor As RichTextEditor = Nothing
    If m_ItemsPanel IsNot Nothing AndAlso m_ThreadedCommentVM IsNot Nothing AndAlso m_ThreadedCommentVM.CommentItems IsNot Nothing Then
      Dim commentItems As List(Of ViewModel.CommentItem) = m_ThreadedCommentVM.CommentItems.ToList()
      ' The index found in CommentItems is passed to GetVisualChild, so the order of the items
      ' and the order of the editors in the panel are expected to match.
      Dim indexOfEditable As Integer = commentItems.FindIndex(Function(c) c.IsInEditMode)
      If indexOfEditable > -1 Then
        richTextEditor = m_ItemsPanel.GetVisualChild(Of RichTextEditor)(indexOfEditable)
      End If
    End If
    Return richTextEditor
  End Function

  Private Sub GiveFocusToRichTextBox(ByVal richTextBox As RichTextBox, Optional ByVal delayInMilliseconds As Integer = 0)
    If richTextBox IsNot Nothing Then
      ' The optional delay sleeps on a pool thread, not on the UI thread. Keyboard.Focus is then
      ' marshalled back to the dispatcher.
      Task.Factory.StartNew(Sub()
                              If delayInMilliseconds > 0 Then
                                Thread.Sleep(delayInMilliseconds)
                              End If
                              System.Windows.Application.Current.Dispatcher.Invoke(Sub()
                                                                                     Keyboard.Focus(richTextBox)
                                                                                   End Sub)

                            End Sub)
    End If
  End Sub

  ''' <summary>
  ''' Set the editable RichTextEditor's MaxHeight to be lower so the min and toolbar icons are shown.
  ''' We need to do this asynchronously because the editable RichTextEditor does not exist when a new CommentItem is created.
  ''' </summary>
  ''' <param name="offset">The height of the toolbar icons.</param>
  ''' <remarks></remarks>
  Private Sub SetRichTextEditorMaxHeight(ByVal offset As Double, Optional ByVal delayInMilliseconds As Integer = 0)
    ' The editor is looked up only when the delegate runs, so an editor created after this call
    ' can still be found.
    Task.Factory.StartNew(Sub()
                            If delayInMilliseconds > 0 Then
                              Thread.Sleep(delayInMilliseconds)
                            End If

                            Application.Current.Dispatcher.Invoke(Sub()

                                                                    Dim rte As RichTextEditor = FindEditableRichTextEditor()
                                                                    If rte IsNot Nothing Then
                                                                      rte.MaxHeight = Me.ActualHeight - offset
                                                                    End If

                                                                  End Sub)


                          End Sub)
  End Sub


  ''' <summary>
  ''' Set the editable RichTextEditor's MaxHeight to be lower so the min and toolbar icons are shown.
  ''' We need to do this asynchronously because the editable RichTextEditor does not exist when a new CommentItem is created.
  ''' </summary>
  ''' <param name="offset">The height of the toolbar icons.</param>
  ''' <remarks></remarks>
  Private Sub SetRichTextEditorMaxHeight(ByVal richTextEditor As RichTextEditor, ByVal offset As Double, Optional ByVal delayInMilliseconds As Integer = 0)
    If richTextEditor IsNot Nothing Then
      ' This overload already holds the editor. BeginInvoke queues the change without making the
      ' pool thread wait for it.
      Task.Factory.StartNew(Sub()
                              If delayInMilliseconds > 0 Then
                                Thread.Sleep(delayInMilliseconds)
                              End If

                              Application.Current.Dispatcher.BeginInvoke(Sub()

                                                                           If richTextEditor IsNot Nothing Then
                                                                             ' If ActualHeight is smaller than the offset, the
                                                                             ' difference is negative.
                                                                             richTextEditor.MaxHeight = Me.ActualHeight - offset
                                                                           End If

                                                                         End Sub)


                            End Sub)
    End If
  End Sub

  Private Sub ResetMaxHeightOfEditableRichTextEditor()
    Dim rte As RichTextEditor = FindEditableRichTextEditor()
    If rte IsNot Nothing Then
      ' Clearing MaxHeight returns the editor to its style or default value before another item
      ' becomes editable.
      rte.ClearValue(FrameworkElement.MaxHeightProperty)
    End If
  End Sub

  Private Sub ScrollToTop(Optional ByVal isAsync As Boolean = False)
    If m_ContentScrollViewer IsNot Nothing Then
      If isAsync Then
        Application.Current.Dispatcher.BeginInvoke(Sub()
                                                     m_ContentScrollViewer.ScrollToHome()
                                                   End Sub)
      Else
        m_ContentScrollViewer.ScrollToHome()
      End If
    End If
  End Sub

  ''' <summary>
  ''' When the control sits in a panel, the flag is set on every visible sibling ThreadedComments,
  ''' including this one, so hidden ones are left unchanged.
  ''' </summary>
  Private Sub DisableThreadedCommentControl(disable As Boolean)

    Dim btc As ThreadedComments

    If ParentPanel IsNot Nothing Then

      For Each uieController As UIElement In m_ParentPanel.Children
        If TypeOf (uieController) Is ThreadedComments Then
          btc = CType(uieController, ThreadedComments)
          If btc IsNot Nothing Then
            If btc.IsVisible Then
              btc.IsDeletingComment = disable 'Per feedback, don't disable ThreadedComments, just the buttons                            
            End If
          End If
        End If
      Next
    Else ' Standalone ThreadedComment
      'Disable this ThreadedComment
      IsDeletingComment = disable
    End If

  End Sub
#End Region

End Class
