Imports Tormevo.Clinic.ViewModel
Imports Tormevo.Framework
Imports Xunit

''' <summary>
''' The popups' view-model side: threaded comments saved through the facade, and the validation
''' error summary's state.
''' </summary>
Public Class PopupsTests
    Implements IClassFixture(Of StandInServerFixture)

    ''' <summary>
    ''' xUnit gives this class its own StandInServerFixture, so the comments saved here live on a
    ''' server of their own.
    ''' </summary>
    Private ReadOnly m_Fixture As StandInServerFixture

    Public Sub New(fixture As StandInServerFixture)
        m_Fixture = fixture
    End Sub

    <Fact>
    Public Sub AddedCommentIsSavedAndLoadedAgain()
        ' Comments are keyed by entity name and ID; a second ThreadedComments with the same pair
        ' reads the same comments back from the server.
        Dim comments As New ThreadedComments("Participant", "P-7", m_Fixture.Facade)
        Dim added As CommentItem = Nothing
        AddHandler comments.CommentAdded, Sub(item) added = item

        ' Adding creates one new comment that is in edit mode.
        comments.AddCommand.Execute(Nothing)
        Dim comment As CommentItem = Assert.Single(comments.CommentItems)
        comment.CommentText = "Prefers morning visits"
        ' Leaving edit mode saves the comment and raises CommentAdded with that same item.
        comments.MoveCurrentCommentItemOutOfEditMode()

        Assert.Same(comment, added)
        Assert.True(comment.IsActive AndAlso Not comment.IsNew AndAlso Not comment.IsInEditMode)
        Dim reloaded As New ThreadedComments("Participant", "P-7", m_Fixture.Facade)
        Assert.Equal("Prefers morning visits", Assert.Single(reloaded.CommentItems).CommentText)
    End Sub

    <Fact>
    Public Sub EditedCommentIsSavedAndCancelledEditPutsBackTheSavedText()
        Dim comments As New ThreadedComments("Participant", "P-9", m_Fixture.Facade)
        comments.AddCommand.Execute(Nothing)
        Dim comment As CommentItem = comments.CommentItems(0)
        comment.CommentText = "First"
        comments.MoveCurrentCommentItemOutOfEditMode()

        comments.EditCommand.Execute(comment)
        comment.CommentText = "Changed"
        ' Leaving edit mode without saving puts back the last saved text, "First".
        comments.MoveCommentItemOutOfEditModeWithoutSave(comment)
        Assert.Equal("First", comment.CommentText)

        comments.EditCommand.Execute(comment)
        comment.CommentText = "Second"
        ' Adding while a comment is being edited takes that comment out of edit mode and saves it;
        ' the reload shows one comment with "Second", so the edit updated the stored comment
        ' instead of adding one, and the blank comment just added was not stored.
        comments.AddCommand.Execute(Nothing)
        Assert.False(comment.IsInEditMode)
        Assert.Equal("Second", Assert.Single(New ThreadedComments("Participant", "P-9", m_Fixture.Facade).CommentItems).CommentText)
    End Sub

    <Fact>
    Public Sub EmptyNewCommentIsDroppedAndDeletedCommentIsNotLoaded()
        Dim comments As New ThreadedComments("Participant", "P-8", m_Fixture.Facade)
        comments.AddCommand.Execute(Nothing)
        ' A new comment with no text is removed instead of being kept.
        comments.RemoveEmptyComment()
        Assert.Empty(comments.CommentItems)

        comments.AddCommand.Execute(Nothing)
        comments.CommentItems(0).CommentText = "To delete"
        comments.CommentItems(0).Save()
        ' The comment is saved first so the delete acts on a stored comment; a reload then finds
        ' none.
        comments.DeleteCommand.Execute(comments.CommentItems(0))

        Assert.Empty(New ThreadedComments("Participant", "P-8", m_Fixture.Facade).CommentItems)
    End Sub

    <Fact>
    Public Sub ValidationSummaryShowsWithErrorsAndHidesWhenMinimized()
        Dim vm As New ErrorVM()
        ' The error is keyed by property name ("Weight"); one error is enough to show the summary
        ' and reveal its window.
        vm.AddValidationError("Weight", New FormatException("Weight must be a number"))
        Assert.True(vm.IsValidationErrorSummaryVisible)
        Assert.Equal(RevealStates.Revealed, vm.Window.RevealState)

        ' Minimizing hides the window only; the errors are kept.
        vm.OnMinimizeValidationErrorSummary(vm)
        Assert.Equal(RevealStates.Hidden, vm.Window.RevealState)

        vm.AddValidationError("Height", New FormatException("Height must be a number"))
        Assert.True(vm.IsValidationErrorSummaryVisible)
        vm.ClearValidationErrors("Weight")
        ' The summary stays visible until the errors under both keys have been cleared.
        vm.ClearValidationErrors("Height")
        Assert.False(vm.IsValidationErrorSummaryVisible)
    End Sub

End Class
