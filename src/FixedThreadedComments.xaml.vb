' Hosts a threaded list of comments whose DataContext is a ThreadedComments view model, and keeps
' a blank comment open for typing while the control is editable. The ItemsControl's Loaded event
' caches two template parts and the view model. Becoming visible or getting a new DataContext adds
' an item through AddCommand, and becoming hidden removes an empty one. Text changes save the item
' being edited. Deleting takes the delete button's command away, asks for confirmation through the
' enclosing ViewBase's view model, and then restores the command in the callback. Focus is moved
' on a background task that marshals back to the dispatcher. Scrolling and finding editors do
' nothing until Loaded has filled the cached fields.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Controls.Primitives
Imports Tormevo.Clinic.ViewModel
Imports System.Threading.Tasks

Public Class FixedThreadedComments
    Inherits UserControl

#Region "Dependency Properties"

    ''' <summary>
    ''' Typed as Object and registered without metadata, so it has no default value, no change
    ''' callback and no render flag.
    ''' </summary>
    Public Shared ReadOnly TitleProperty As DependencyProperty = DependencyProperty.Register("Title", GetType(Object), GetType(FixedThreadedComments))
    Public Property Title() As Object
        Get
            Return GetValue(TitleProperty)
        End Get
        Set(ByVal value As Object)
            SetValue(TitleProperty, value)
        End Set
    End Property

    Public Shared ReadOnly IsReadOnlyProperty As DependencyProperty = DependencyProperty.Register("IsReadOnly", GetType(Boolean), GetType(FixedThreadedComments),
                                                                                                  New FrameworkPropertyMetadata(False,
                                                                                                                                FrameworkPropertyMetadataOptions.AffectsRender,
                                                                                                                                AddressOf OnIsReadOnlyPropertyChanged))
    Public Property IsReadOnly() As Boolean
        Get
            Return CBool(GetValue(IsReadOnlyProperty))
        End Get
        Set(ByVal value As Boolean)
            SetValue(IsReadOnlyProperty, value)
        End Set
    End Property
    ''' <summary>
    ''' Static entry point that the metadata needs; it forwards to the instance overload on the
    ''' control whose value changed.
    ''' </summary>
    Private Shared Sub OnIsReadOnlyPropertyChanged(ByVal d As DependencyObject,
                                                      ByVal e As DependencyPropertyChangedEventArgs)
        DirectCast(d, FixedThreadedComments).OnIsReadOnlyPropertyChanged(e)
    End Sub
    ''' <summary>
    ''' Tells SecurityBehaviors about the change on every switch. Only a switch to True also ends
    ''' the current edit, and only if a view model has been cached.
    ''' </summary>
    Private Sub OnIsReadOnlyPropertyChanged(ByVal e As DependencyPropertyChangedEventArgs)
        SecurityBehaviors.OnFixedThreadedCommentsIsReadOnlyChanged(Me, EventArgs.Empty)
        If CType(e.NewValue, Boolean) Then
            If Not m_ThreadedCommentVM Is Nothing Then
                m_ThreadedCommentVM.MoveCurrentCommentItemOutOfEditMode()
            End If
        End If
    End Sub

#End Region

#Region "Member Variables"

    ''' <summary>
    ''' Found by name in CommentItemsControl's template on Loaded. It stays Nothing before that, or
    ''' if the template has no such part, and then ScrollToTop does nothing.
    ''' </summary>
    Private m_ContentScrollViewer As System.Windows.Controls.ScrollViewer
    ''' <summary>
    ''' Also found on Loaded. FindEditableRichTextEditor searches it for editors, so focusing the
    ''' edited comment does nothing while it is Nothing.
    ''' </summary>
    Private m_ItemsPanel As System.Windows.Controls.Panel
    Private m_ViewBase As ViewBase
    Private m_ViewBaseViewModel As ViewModel.ViewModelBase
    ''' <summary>
    ''' The DataContext cast with TryCast, so it is Nothing whenever the DataContext is not a
    ''' ThreadedComments. Every method checks it before use.
    ''' </summary>
    Private m_ThreadedCommentVM As Global.Tormevo.Clinic.ViewModel.ThreadedComments

#End Region

#Region "Properties"

    ''' <summary>
    ''' Finds the nearest ViewBase visual ancestor once and caches both it and its DataContext. If
    ''' no ancestor is found yet, the next call searches again. DirectCast requires that DataContext
    ''' to be a ViewModelBase or Nothing. Reading this property also fills m_ViewBaseViewModel,
    ''' which DeleteButton_Click relies on.
    ''' </summary>
    Private ReadOnly Property ViewBaseViewModel As ViewModelBase
        Get
            If m_ViewBaseViewModel Is Nothing Then
                If m_ViewBase Is Nothing Then
                    m_ViewBase = UIExtentionMethods.GetVisualParent(Of ViewBase)(Me)
                End If
                If Not m_ViewBase Is Nothing Then
                    m_ViewBaseViewModel = DirectCast(m_ViewBase.DataContext, ViewModelBase)
                End If
            End If
            Return m_ViewBaseViewModel
        End Get
    End Property

#End Region

    Public Sub New()
        InitializeComponent()
        MessageBoxPresenter.Attach()
    End Sub

#Region "Event Handlers"

    ''' <summary>
    ''' Handles the inner ItemsControl's Loaded event, not the UserControl's, because the template
    ''' parts only exist once that control has applied its template.
    ''' </summary>
    Private Sub ThreadedComments_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles CommentItemsControl.Loaded
        m_ContentScrollViewer = DirectCast(CommentItemsControl.Template.FindName("PART_ContentScrollViewer", CommentItemsControl), System.Windows.Controls.ScrollViewer)
        m_ItemsPanel = DirectCast(CommentItemsControl.Template.FindName("PART_ItemsPanel", CommentItemsControl), System.Windows.Controls.Panel)

        ' Read again here because the DataContext can already be set before Loaded, and then
        ' DataContextChanged may have run while the template fields were still empty.
        m_ThreadedCommentVM = TryCast(Me.DataContext, Global.Tormevo.Clinic.ViewModel.ThreadedComments)

        ScrollToTop()
    End Sub

    Private Sub ThreadedComments_DataContextChanged(ByVal sender As Object, ByVal e As System.Windows.DependencyPropertyChangedEventArgs) Handles Me.DataContextChanged
        m_ThreadedCommentVM = TryCast(Me.DataContext, Global.Tormevo.Clinic.ViewModel.ThreadedComments)

        If m_ThreadedCommentVM Is Nothing Then
            Return
        End If

        ' Adds a blank comment only when neither IsReadOnly nor the attached group read-only flag
        ' is set, and only when no item is already in edit mode. This keeps repeated DataContext
        ' changes from stacking blank items.
        If Not IsReadOnly AndAlso Not CBool(Me.GetValue(SecurityBehaviors.GroupReadOnlyProperty)) AndAlso Not m_ThreadedCommentVM.CommentItems Is Nothing AndAlso Not m_ThreadedCommentVM.CommentItems.Any(Function(c) c.IsInEditMode) Then
            m_ThreadedCommentVM.AddCommand.Execute(Nothing)
        End If

        'reset the property as it was conflicting with the property of same name in the viewbase if not.
        m_ViewBaseViewModel = Nothing

    End Sub

    'to ensure that a new comment item is added on the first invisible to visible for a tab transition
    Private Sub ThreadedComments_IsVisibleChanged(sender As Object, e As System.Windows.DependencyPropertyChangedEventArgs) Handles Me.IsVisibleChanged
        ' Repeats the add check on each hidden-to-visible switch. It scrolls to the top first so
        ' the new item, which appears at the top, is in view.
        If Me.IsVisible Then        'tab just changed from hidden to visible
            If Not IsReadOnly AndAlso Not CBool(Me.GetValue(SecurityBehaviors.GroupReadOnlyProperty)) Then
                If Not m_ThreadedCommentVM Is Nothing AndAlso Not m_ThreadedCommentVM.CommentItems.Any(Function(c) c.IsInEditMode) Then
                    ScrollToTop()
                    m_ThreadedCommentVM.AddCommand.Execute(Nothing)
                End If
            End If
        Else        'tab just changed from visible to hidden
            If Not m_ThreadedCommentVM Is Nothing Then
                ' On hiding, any empty comment is removed so blank items don't build up between
                ' visits.
                m_ThreadedCommentVM.RemoveEmptyComment()
            End If
            ScrollToTop()
        End If
    End Sub

    Private Sub CommentRichTextEditor_RichTextBoxLoaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
    End Sub

    ''' <summary>
    ''' Saves on each keystroke while the editor is writable and its CommentItem is in edit mode,
    ''' but only when the text differs from the previous text. DirectCast means the sender must be a
    ''' RichTextEditor.
    ''' </summary>
    Private Sub CommentRichTextEditor_RichTextBoxTextChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim commentRichTextEditor As RichTextEditor = DirectCast(sender, RichTextEditor)
        If Not commentRichTextEditor Is Nothing AndAlso Not commentRichTextEditor.IsReadOnly AndAlso Not CType(commentRichTextEditor.GetValue(SecurityBehaviors.GroupReadOnlyProperty), Boolean) Then
            If Not commentRichTextEditor.DataContext Is Nothing Then
                Dim commentItemVM As CommentItem = TryCast(commentRichTextEditor.DataContext, CommentItem)
                If Not commentItemVM Is Nothing Then
                    If commentItemVM.IsInEditMode AndAlso Not commentItemVM.IsCommentTextSameAsPrevious Then
                        commentItemVM.Save()
                    End If
                End If
            End If
        End If
    End Sub

#End Region

#Region "Button Event Handlers"

    ''' <summary>
    ''' Adds nothing by itself: it takes the current item out of edit mode and scrolls to the top.
    ''' </summary>
    Private Sub AddButton_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        If Not m_ThreadedCommentVM Is Nothing Then
            m_ThreadedCommentVM.MoveCurrentCommentItemOutOfEditMode()
        End If

        ScrollToTop()
    End Sub

    ''' <summary>
    ''' Walks up the logical tree from the clicked button to the nearest Grid, then looks down that
    ''' Grid's visual tree for its RichTextEditor and focuses the editor's text box.
    ''' </summary>
    Private Sub EditButton_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim editButton As Button = DirectCast(e.Source, Button)
        If Not editButton Is Nothing Then
            Dim detailPanel As Grid = UIExtentionMethods.GetLogicalParent(Of Grid)(editButton)
            If Not detailPanel Is Nothing Then
                Dim richTextEditor As RichTextEditor = detailPanel.GetVisualChild(Of RichTextEditor)()
                GiveFocusToRichTextBox(richTextEditor.RichTextBox)
            End If
        End If
    End Sub

    Private Sub DeleteButton_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim deleteButton As Button = DirectCast(e.Source, Button)
        If Not deleteButton Is Nothing Then
            ' The check also fills m_ViewBaseViewModel as a side effect. The ShowMessageBox call
            ' below uses that field, so this check must come first.
            If Not ViewBaseViewModel Is Nothing Then
                Dim editedCommentItem As CommentItem = Nothing
                Dim commentItemBeingDeleted As CommentItem = DirectCast(deleteButton.CommandParameter, CommentItem)
                Dim messageBoxCommentDetail As String = String.Empty

                If Not commentItemBeingDeleted Is Nothing Then
                    'cancel any current edit
                    If Not m_ThreadedCommentVM Is Nothing Then
                        ' SingleOrDefault keeps a rule that at most one item is in edit mode: it
                        ' returns Nothing when none is, and throws when more than one is.
                        editedCommentItem = (From c In m_ThreadedCommentVM.CommentItems
                                            Where Not c Is Nothing AndAlso c.IsInEditMode).SingleOrDefault
                        If Not editedCommentItem Is Nothing Then
                            ' Deleting a different item moves the edited one out of edit mode
                            ' through the normal path. Deleting the edited item itself leaves edit
                            ' mode without saving.
                            If Not commentItemBeingDeleted Is editedCommentItem Then
                                m_ThreadedCommentVM.MoveCurrentCommentItemOutOfEditMode()
                            Else
                                'this is an edit cancel
                                m_ThreadedCommentVM.MoveCommentItemOutOfEditModeWithoutSave(editedCommentItem)
                            End If
                        End If
                    End If

                    ' Builds text such as " dated <short date> at <short time>", using the current
                    ' culture's formats. It fills the placeholder in DeleteMessage.
                    messageBoxCommentDetail = " dated " + commentItemBeingDeleted.CommentDate.ToShortDateString + _
                                                                   " at " + commentItemBeingDeleted.CommentDate.ToShortTimeString

                    'Disable the button's command (to prevent change of state due to dirty cascade)
                    Dim deleteCommand As ICommand = deleteButton.Command
                    ' The command is put back in OnDeleteMessageBoxClosed from Item2 of the tuple,
                    ' so every path out of this method has to reach that callback.
                    deleteButton.Command = Nothing

                    ' Item3 is the item that was in edit mode when Delete was clicked, or Nothing.
                    ' The callback uses it to reopen that edit if the user answers No.
                    Dim passedParameter As Tuple(Of Button, ICommand, CommentItem) = New Tuple(Of Button, ICommand, CommentItem)(deleteButton, deleteCommand, editedCommentItem)

                    'if this is a new record with no text, we want to avoid the message box confirmation
                    If commentItemBeingDeleted.IsNew AndAlso String.IsNullOrWhiteSpace(commentItemBeingDeleted.PreviousCommentText) Then
                        OnDeleteMessageBoxClosed(New ViewModel.MessageBoxButtonPressedEventArgs(MessageBoxResult.Yes, passedParameter))
                        Return
                    Else
                        m_ViewBaseViewModel.ShowMessageBox(String.Format(StringTable.ThreadedComments.MessageBoxPrompt.DeleteMessage, messageBoxCommentDetail),
                                                            StringTable.ThreadedComments.MessageBoxPrompt.DeleteMessageTitle, MessageBoxButton.YesNo, MessageBoxImage.Question, passedParameter,
                                                            AddressOf OnDeleteMessageBoxClosed, False, False)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs for both answers. It first puts back the command and re-enables the button's Grid, then
    ''' either deletes or restores the edit. For example, if the user is editing A, deletes B and
    ''' answers No, A was moved out of edit mode earlier and EditCommand now puts it back and
    ''' focuses it.
    ''' </summary>
    Private Sub OnDeleteMessageBoxClosed(ByVal e As ViewModel.MessageBoxButtonPressedEventArgs)
        Dim deleteButton As Button = Nothing
        Dim cancelEditCommentItem As CommentItem = Nothing
        Dim passedParameter As Tuple(Of Button, ICommand, CommentItem) = DirectCast(e.PassedParameter, Tuple(Of Button, ICommand, CommentItem))


        If Not passedParameter Is Nothing Then
            'Extract the button and the command for the delete from the passed parameter 
            deleteButton = passedParameter.Item1
            If Not deleteButton Is Nothing Then
                ' can't pass the button command through a message box (as it will conflict with the binding to display the message box), re-instantiate it here.
                deleteButton.Command = passedParameter.Item2

                ' Nearest visual Grid ancestor of the button; the delete flow disables it, so it
                ' is re-enabled here.
                Dim deleteButtonParentDiv As Grid = UIExtentionMethods.GetVisualParent(Of Grid)(deleteButton)

                'because of the dirty cascade behavior, the parent div needs to be re-enabled, which is done here
                deleteButtonParentDiv.IsEnabled = True
            End If

            'Extract any edited comment item to possibly revert the state to

            cancelEditCommentItem = passedParameter.Item3
        End If

        If e.Result = MessageBoxResult.Yes Then
            ' The delete runs only if the restored command is not Nothing, and it receives the
            ' button's CommandParameter, which is the item being deleted.
            If Not deleteButton Is Nothing AndAlso Not deleteButton.Command Is Nothing Then
                deleteButton.Command.Execute(deleteButton.CommandParameter)
            End If
        ElseIf Not cancelEditCommentItem Is Nothing Then
            If Not m_ThreadedCommentVM Is Nothing Then

                m_ThreadedCommentVM.EditCommand.Execute(cancelEditCommentItem)
                ' Finds the editor by the position of whichever item is now in edit mode, rather
                ' than by the tuple's item reference.
                GiveFocusToRichTextBox(FindEditableRichTextBox())
            End If
        End If
    End Sub

#End Region

#Region "Focus Setting"

    Private Function FindEditableRichTextBox() As System.Windows.Controls.RichTextBox
        Dim richTextEditor As RichTextEditor = FindEditableRichTextEditor()
        If Not richTextEditor Is Nothing Then
            Return richTextEditor.RichTextBox
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Turns the position of the first item in edit mode into the editor with that same index under
    ''' the items panel. This assumes the panel's editors appear in CommentItems order. For items
    ''' [A, B(editing), C], FindIndex gives 1 and the editor at index 1 is returned; if none is
    ''' editing, it gives -1 and the method returns Nothing.
    ''' </summary>
    Private Function FindEditableRichTextEditor() As RichTextEditor
        Dim editibleRichTextEditor As RichTextEditor = Nothing
        If Not m_ItemsPanel Is Nothing AndAlso Not m_ThreadedCommentVM Is Nothing AndAlso Not m_ThreadedCommentVM.CommentItems Is Nothing Then
            Dim lst As List(Of CommentItem) = m_ThreadedCommentVM.CommentItems.ToList()
            Dim i As Integer = lst.FindIndex(Function(c) c.IsInEditMode)

            If i > -1 Then
                editibleRichTextEditor = m_ItemsPanel.GetVisualChild(Of RichTextEditor)(i)
            End If
        End If
        Return editibleRichTextEditor
    End Function

    ''' <summary>
    ''' Returns to the caller at once. A thread-pool task optionally sleeps, then uses
    ''' Dispatcher.Invoke to focus on the UI thread, so focus is applied after the current UI work.
    ''' No caller here passes a delay, so the sleep is skipped.
    ''' </summary>
    Private Sub GiveFocusToRichTextBox(ByVal richTextBox As System.Windows.Controls.RichTextBox, Optional ByVal delayInMilliseconds As Integer = 0)
        If Not richTextBox Is Nothing Then
            Dim t As Task = Task.Factory.StartNew(Sub()
                                                      If delayInMilliseconds > 0 Then
                                                          System.Threading.Thread.Sleep(delayInMilliseconds)
                                                      End If

                                                      Application.Current.Dispatcher.Invoke(Sub()
                                                                                                Keyboard.Focus(richTextBox)
                                                                                            End Sub)
                                                  End Sub)

        End If
    End Sub

#End Region

#Region "Scroll"

    ''' <summary>
    ''' With isAsync, ScrollToHome is queued on the dispatcher so it runs after pending layout.
    ''' Every caller here uses the default, synchronous path.
    ''' </summary>
    Private Sub ScrollToTop(Optional ByVal isAsync As Boolean = False)
        If Not m_ContentScrollViewer Is Nothing Then
            If isAsync Then
                Application.Current.Dispatcher.BeginInvoke(Sub()
                                                               m_ContentScrollViewer.ScrollToHome()
                                                           End Sub)
            Else
                m_ContentScrollViewer.ScrollToHome()
            End If
        End If
    End Sub

#End Region

End Class
