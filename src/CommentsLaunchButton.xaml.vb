' Provides a button that opens a comment panel in one of two modes, chosen by UseThreadedComments
' on each click. One mode is a single-text Comments control bound two-way to CommentText; the
' other is a ThreadedComments control that takes a view model as its DataContext. Each panel is
' built on its first click and added to the top-level view grid, and later clicks only toggle its
' visibility. IsCommentTextExists follows either non-blank CommentText or any active item in the
' threaded view model, which is refreshed on its CommentAdded and CommentDeleted events. Replacing
' the view model discards the threaded panel and unloading discards both, so the next click builds
' a fresh one.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports Tormevo.Clinic.ViewModel



''' <summary>
''' Interaction logic for CommentsLaunchButton.xaml
''' </summary>
Public Class CommentsLaunchButton

#Region "DependencyProperites"
    'Keeps track if Comment text exists or not
    Public Shared ReadOnly IsCommentTextExistsProperty As DependencyProperty =
        DependencyProperty.Register(
            "IsCommentTextExists",
         GetType(Boolean),
         GetType(CommentsLaunchButton),
         New FrameworkPropertyMetadata(False, FrameworkPropertyMetadataOptions.AffectsRender))

    ''' <summary>
    ''' Set by the change handlers below rather than by callers; AffectsRender requests a new render
    ''' pass whenever the flag flips.
    ''' </summary>
    Public Property IsCommentTextExists As Boolean
        Get
            Return CType(GetValue(IsCommentTextExistsProperty), Boolean)
        End Get

        Set(ByVal value As Boolean)
            SetValue(IsCommentTextExistsProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TitleTextProperty As DependencyProperty =
      DependencyProperty.Register(
                          "TitleText",
                          GetType(String),
                          GetType(CommentsLaunchButton),
                          New FrameworkPropertyMetadata(
                              String.Empty,
                              FrameworkPropertyMetadataOptions.AffectsRender,
                              AddressOf OnTitleTextPropertyChanged))

    Public Property TitleText As String
        Get
            Return DirectCast(Me.GetValue(TitleTextProperty), String)
        End Get
        Set(ByVal value As String)
            Me.SetValue(TitleTextProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Static metadata callback that forwards to the instance method, so a subclass can react by
    ''' overriding it; the base override does nothing.
    ''' </summary>
    Private Shared Sub OnTitleTextPropertyChanged(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        DirectCast(o, CommentsLaunchButton).OnTitleTextPropertyChanged(e)
    End Sub
    Protected Overridable Sub OnTitleTextPropertyChanged(ByVal e As DependencyPropertyChangedEventArgs)

    End Sub

    ''' <summary>
    ''' Defaults to Nothing, so IsCommentTextExists stays False until text arrives.
    ''' BindsTwoWayByDefault lets edits that reach this property be pushed back to the host's
    ''' binding source.
    ''' </summary>
    Public Shared ReadOnly CommentTextProperty As DependencyProperty =
        DependencyProperty.Register(
                            "CommentText",
                            GetType(String),
                            GetType(CommentsLaunchButton),
                            New FrameworkPropertyMetadata(
                                 Nothing,
                                 FrameworkPropertyMetadataOptions.AffectsRender Or FrameworkPropertyMetadataOptions.BindsTwoWayByDefault,
                                AddressOf OnCommentTextPropertyChanged))

    Public Property CommentText As String
        Get
            Return DirectCast(Me.GetValue(CommentTextProperty), String)
        End Get
        Set(ByVal value As String)
            Me.SetValue(CommentTextProperty, value)
        End Set
    End Property

    Private Shared Sub OnCommentTextPropertyChanged(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        DirectCast(o, CommentsLaunchButton).OnCommentTextPropertyChanged(e)
    End Sub

    Protected Overridable Sub OnCommentTextPropertyChanged(ByVal e As DependencyPropertyChangedEventArgs)
        ' Blank-only text counts as no comment: "   " gives False and "abc" gives True.
        ' CStr(Nothing) stays Nothing, which IsNullOrWhiteSpace treats as empty.
        Me.IsCommentTextExists = Not String.IsNullOrWhiteSpace(CStr(e.NewValue))
    End Sub

    ''' <summary>
    ''' Passed by binding into whichever panel is built, as read-only state.
    ''' </summary>
    Public Shared ReadOnly CommentIsReadOnlyProperty As DependencyProperty =
        DependencyProperty.Register(
                            "CommentIsReadOnly",
                            GetType(Boolean),
                            GetType(CommentsLaunchButton),
                            New FrameworkPropertyMetadata(
                                False))

    Public Property CommentIsReadOnly As Boolean
        Get
            Return CType(Me.GetValue(CommentIsReadOnlyProperty), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me.SetValue(CommentIsReadOnlyProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Read on every click, so changing it switches which panel the next click opens; an already
    ''' built panel of the other kind is left in the grid.
    ''' </summary>
    Public Shared ReadOnly UseThreadedCommentsProperty As DependencyProperty =
       DependencyProperty.Register(
                           "UseThreadedComments",
                           GetType(Boolean),
                           GetType(CommentsLaunchButton),
                           New FrameworkPropertyMetadata(
                               False,
                               FrameworkPropertyMetadataOptions.AffectsRender))

    Public Property UseThreadedComments As Boolean
        Get
            Return CType(Me.GetValue(UseThreadedCommentsProperty), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me.SetValue(UseThreadedCommentsProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' No default value is given, so it starts as Nothing and no events are hooked until a model is
    ''' assigned.
    ''' </summary>
    Public Shared ReadOnly ThreadedCommentsViewModelProperty As DependencyProperty =
        DependencyProperty.Register(
                            "ThreadedCommentsViewModel",
                            GetType(Tormevo.Clinic.ViewModel.ThreadedComments),
                            GetType(CommentsLaunchButton),
                            New FrameworkPropertyMetadata(AddressOf OnThreadedCommentsViewModelPropertyChanged))

    Public Property ThreadedCommentsViewModel As Tormevo.Clinic.ViewModel.ThreadedComments
        Get
            Return DirectCast(Me.GetValue(ThreadedCommentsViewModelProperty), Tormevo.Clinic.ViewModel.ThreadedComments)
        End Get
        Set(ByVal value As Tormevo.Clinic.ViewModel.ThreadedComments)
            Me.SetValue(ThreadedCommentsViewModelProperty, value)
        End Set
    End Property

    Private Shared Sub OnThreadedCommentsViewModelPropertyChanged(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        DirectCast(o, CommentsLaunchButton).OnThreadedCommentsViewModelPropertyChanged(e)
    End Sub

    Private Sub OnThreadedCommentsViewModelPropertyChanged(ByVal e As DependencyPropertyChangedEventArgs)
        ' The threaded panel received the old model as its DataContext when it was built and is
        ' never updated afterwards, so it is discarded here and the next click rebuilds it with
        ' the new model.
        If Not (m_ThreadedCommentsControl Is Nothing) Then
            m_ThreadedCommentsControl.Visibility = Windows.Visibility.Collapsed
            UIElementHelper.RemoveFromTopLevelViewGrid(m_ThreadedCommentsControl)
            m_ThreadedCommentsControl = Nothing
        End If

        If Not e.OldValue Is Nothing Then
            Dim oldViewModel As Tormevo.Clinic.ViewModel.ThreadedComments = DirectCast(e.OldValue, Tormevo.Clinic.ViewModel.ThreadedComments)
            ' Unhooks the old model so it no longer updates this button's flag after being
            ' replaced.
            RemoveHandler oldViewModel.CommentAdded, AddressOf OnThreadedCommentsChanged
            RemoveHandler oldViewModel.CommentDeleted, AddressOf OnThreadedCommentsChanged
        End If

        If Not e.NewValue Is Nothing Then
            Dim commentViewModel As Tormevo.Clinic.ViewModel.ThreadedComments = DirectCast(e.NewValue, Tormevo.Clinic.ViewModel.ThreadedComments)
            If Not commentViewModel Is Nothing Then
                ' Recomputes the flag from active items only: for example, three items with one
                ' active gives True, while an empty list or all inactive items gives False.
                IsCommentTextExists = commentViewModel.CommentItems.Where(Function(c) c.IsActive).Any()

                ' Removing before adding leaves exactly one subscription per event, even if this
                ' handler was already attached to the same model.
                RemoveHandler commentViewModel.CommentAdded, AddressOf OnThreadedCommentsChanged
                AddHandler commentViewModel.CommentAdded, AddressOf OnThreadedCommentsChanged
                RemoveHandler commentViewModel.CommentDeleted, AddressOf OnThreadedCommentsChanged
                AddHandler commentViewModel.CommentDeleted, AddressOf OnThreadedCommentsChanged
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shared by both events. The item argument is ignored and the whole list is rescanned, so an
    ''' add and a delete lead to the same recompute.
    ''' </summary>
    Private Sub OnThreadedCommentsChanged(ByVal commentItem As CommentItem)
        If Not ThreadedCommentsViewModel Is Nothing Then
            IsCommentTextExists = ThreadedCommentsViewModel.CommentItems.Where(Function(c) c.IsActive).Any()
        End If
    End Sub

    ''' <summary>
    ''' Defaults to True and is bound into the threaded panel's add button visibility.
    ''' </summary>
    Public Shared ReadOnly ThreadedCommentsAddButtonVisibleProperty As DependencyProperty =
     DependencyProperty.Register(
                         "ThreadedCommentsAddButtonVisible",
                         GetType(Boolean),
                         GetType(CommentsLaunchButton),
                         New FrameworkPropertyMetadata(True, FrameworkPropertyMetadataOptions.AffectsRender))

    Public Property ThreadedCommentsAddButtonVisible As Boolean
        Get
            Return CBool(Me.GetValue(ThreadedCommentsAddButtonVisibleProperty))
        End Get

        Set(ByVal value As Boolean)
            Me.SetValue(ThreadedCommentsAddButtonVisibleProperty, value)
        End Set
    End Property
#End Region

#Region "Private Fields"
    ''' <summary>
    ''' Built on the first click in non-threaded mode; it goes back to Nothing when the button
    ''' unloads.
    ''' </summary>
    Private m_CommentControl As Comments = Nothing
    ''' <summary>
    ''' Looked up by the name "CommentsRichTextBox" right after the Comments panel is built.
    ''' </summary>
    Private m_CommentControlRichTextBox As RichTextBox = Nothing
    ''' <summary>
    ''' Built on the first click in threaded mode; it goes back to Nothing on unload or when the
    ''' view model changes.
    ''' </summary>
    Private m_ThreadedCommentsControl As ThreadedComments
#End Region

    Private Sub CommentsLaunchButton_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        If Me.UseThreadedComments Then
            HandleThreadedComments()
        Else
            ' The first click builds and shows the panel; later clicks only flip its visibility
            ' between Visible and Collapsed.
            If m_CommentControl Is Nothing Then
                m_CommentControl = New Comments

                'Set values for the comment control's properties
                m_CommentControl.PopupParent = UIExtentionMethods.GetVisualParent(Of PopupContainer)(Me)

                ' All three bindings use this button as their source. Title and read-only flow
                ' into the panel, while comment text is TwoWay, so typing in the panel updates
                ' CommentText and, through its change handler, IsCommentTextExists.
                m_CommentControl.AddBindingDP(Me, TitleTextProperty, Comments.TitleTextProperty, UpdateSourceTrigger.Default, Nothing, Nothing, BindingMode.Default, Nothing)
                m_CommentControl.AddBindingDP(Me, CommentIsReadOnlyProperty, Comments.CommentIsReadOnlyProperty, UpdateSourceTrigger.Default, Nothing, Nothing, BindingMode.Default, Nothing)
                m_CommentControl.AddBindingDP(Me, CommentTextProperty, Comments.CommentTextProperty, UpdateSourceTrigger.Default, Nothing, Nothing, BindingMode.TwoWay, Nothing)

                ' Copies the current GroupReadOnly value once instead of binding it, so later
                ' changes on the button do not reach an already built panel.
                m_CommentControl.SetValue(SecurityBehaviors.GroupReadOnlyProperty, CBool(Me.GetValue(SecurityBehaviors.GroupReadOnlyProperty)))

                'Add Comment Control to the top level view grid                 
                UIElementHelper.AddToTopLevelViewGrid(Me, m_CommentControl)

                'Finally, Make Comments control visible to show it on UI
                m_CommentControl.Visibility = Windows.Visibility.Visible

                ' Looked up only after the panel has been added to the grid and made visible.
                m_CommentControlRichTextBox = CType(m_CommentControl.FindName("CommentsRichTextBox"), RichTextBox)
            Else
                'Toggle comment control visibility
                If m_CommentControl.Visibility = Windows.Visibility.Collapsed Then
                    m_CommentControl.Visibility = Windows.Visibility.Visible
                Else
                    m_CommentControl.Visibility = Windows.Visibility.Collapsed
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Follows the same build-once-then-toggle pattern as the non-threaded branch of the click
    ''' handler.
    ''' </summary>
    Private Sub HandleThreadedComments()
        If Me.m_ThreadedCommentsControl Is Nothing Then
            'Create and add it to the top level grid
            Me.m_ThreadedCommentsControl = New ThreadedComments

            m_ThreadedCommentsControl.PopupParent = UIExtentionMethods.GetVisualParent(Of PopupContainer)(Me)

            'Set dataContext for ThreadedComments
            m_ThreadedCommentsControl.DataContext = Me.ThreadedCommentsViewModel

            'Set Bindings 
            Dim titleBinding As New Binding
            ' Each binding sets this button as its Source explicitly because the panel's
            ' DataContext is the view model, not this button.
            titleBinding.Source = Me
            titleBinding.Path = New PropertyPath("TitleText")
            m_ThreadedCommentsControl.SetBinding(ThreadedComments.TitleProperty, titleBinding)

            Dim isReadOnlyBinding As New Binding
            isReadOnlyBinding.Source = Me
            isReadOnlyBinding.Path = New PropertyPath("CommentIsReadOnly")
            m_ThreadedCommentsControl.SetBinding(ThreadedComments.IsReadOnlyProperty, isReadOnlyBinding)

            Dim addButtonVisibleBinding As New Binding
            addButtonVisibleBinding.Source = Me
            addButtonVisibleBinding.Path = New PropertyPath("ThreadedCommentsAddButtonVisible")
            m_ThreadedCommentsControl.SetBinding(ThreadedComments.AddButtonVisibleProperty, addButtonVisibleBinding)

            ' Copied once here as well, just as for the Comments panel.
            m_ThreadedCommentsControl.SetValue(SecurityBehaviors.GroupReadOnlyProperty, CBool(Me.GetValue(SecurityBehaviors.GroupReadOnlyProperty)))

            UIElementHelper.AddToTopLevelViewGrid(Me, m_ThreadedCommentsControl)

            'Show the control
            m_ThreadedCommentsControl.Visibility = Windows.Visibility.Visible
        Else
            ' A Hidden value counts as not Collapsed, so the next click collapses the panel.
            If m_ThreadedCommentsControl.Visibility = Windows.Visibility.Collapsed Then
                m_ThreadedCommentsControl.Visibility = Windows.Visibility.Visible
            Else
                m_ThreadedCommentsControl.Visibility = Windows.Visibility.Collapsed
            End If
        End If
    End Sub


    ''' <summary>
    ''' The panels were added to the top-level grid rather than under this button, so they are
    ''' removed here when it unloads; the next click after a reload rebuilds them.
    ''' </summary>
    Private Sub LaunchButtonButton_Unloaded(ByVal sender As Object, ByVal e As RoutedEventArgs)
        If Not m_CommentControl Is Nothing Then
            m_CommentControl.Visibility = Windows.Visibility.Collapsed
            UIElementHelper.RemoveFromTopLevelViewGrid(m_CommentControl)
            m_CommentControl = Nothing
        End If

        If Not m_ThreadedCommentsControl Is Nothing Then
            m_ThreadedCommentsControl.Visibility = Windows.Visibility.Collapsed
            UIElementHelper.RemoveFromTopLevelViewGrid(m_ThreadedCommentsControl)
            m_ThreadedCommentsControl = Nothing
        End If
    End Sub

End Class
