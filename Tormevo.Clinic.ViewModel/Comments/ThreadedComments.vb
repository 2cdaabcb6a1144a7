Imports System.Collections.ObjectModel
Imports System.Globalization
Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' The comments kept on one record (its owner type and id), newest first. At most one comment
    ''' is in edit mode; a new comment is saved, and counts as active, once it has text.
    ''' Comments are loaded and saved as "Comment" records through the data facade.
    ''' </summary>
    Public Class ThreadedComments
        Inherits NotifyPropertyChangedBase

#Region "Fields"
        Private Const EntityName As String = "Comment"
        Private ReadOnly m_Facade As DataFacadeProxy
        Private ReadOnly m_OwnerType As String
        Private ReadOnly m_OwnerId As String
        Private ReadOnly m_CommentItems As New ObservableCollection(Of CommentItem)
#End Region

#Region "Events"
        ''' <summary>Raised when a new comment has been saved for the first time.</summary>
        Public Event CommentAdded(commentItem As CommentItem)
        ''' <summary>Raised when a comment has been deleted.</summary>
        Public Event CommentDeleted(commentItem As CommentItem)
#End Region

#Region "Constructors"
        ''' <summary>
        ''' Loads the active comments of the owner record through the facade (by default the
        ''' facade of DataServicesFactory).
        ''' </summary>
        Public Sub New(ownerType As String, ownerId As String, Optional facade As DataFacadeProxy = Nothing)
            m_Facade = If(facade, DataServicesFactory.GetDataFacade())
            m_OwnerType = ownerType
            m_OwnerId = ownerId
            AddCommand = New RelayCommand(Sub(p) AddComment())
            EditCommand = New RelayCommand(Sub(p) EditComment(TryCast(p, CommentItem)))
            DeleteCommand = New RelayCommand(Sub(p) DeleteComment(TryCast(p, CommentItem)))
            Dim criteria As New Dictionary(Of String, String) From {{"OwnerType", ownerType}, {"OwnerId", ownerId}, {"IsActive", "True"}}
            For Each record As DataRecord In m_Facade.Search(EntityName, criteria).OrderByDescending(Function(r) r("CommentDate"))
                m_CommentItems.Add(New CommentItem(Me, record.Id, record("CommentText"), Date.Parse(record("CommentDate"), CultureInfo.InvariantCulture, DateTimeStyles.RoundtripKind)))
            Next
        End Sub
#End Region

#Region "Properties"
        Public ReadOnly Property CommentItems As ObservableCollection(Of CommentItem)
            Get
                Return m_CommentItems
            End Get
        End Property

        ''' <summary>Starts a new comment in edit mode at the top, after saving the one being edited.</summary>
        Public ReadOnly Property AddCommand As ICommand
        ''' <summary>Puts the comment of the parameter in edit mode, after saving the one being edited.</summary>
        Public ReadOnly Property EditCommand As ICommand
        ''' <summary>Deletes the comment of the parameter.</summary>
        Public ReadOnly Property DeleteCommand As ICommand
#End Region

#Region "Methods"
        ''' <summary>
        ''' Saves the comment in edit mode (if its text changed) and takes it out of edit mode; a
        ''' new comment without text is dropped.
        ''' </summary>
        Public Sub MoveCurrentCommentItemOutOfEditMode()
            Dim current As CommentItem = m_CommentItems.FirstOrDefault(Function(c) c.IsInEditMode)
            If current Is Nothing Then Return
            If current.IsNew AndAlso String.IsNullOrWhiteSpace(current.CommentText) Then
                m_CommentItems.Remove(current)
                Return
            End If
            If Not current.IsCommentTextSameAsPrevious Then current.Save()
            current.IsInEditMode = False
        End Sub

        ''' <summary>Takes the comment out of edit mode and puts back its saved text.</summary>
        Public Sub MoveCommentItemOutOfEditModeWithoutSave(commentItem As CommentItem)
            If commentItem Is Nothing Then Return
            commentItem.CommentText = commentItem.PreviousCommentText
            commentItem.IsInEditMode = False
        End Sub

        ''' <summary>Drops the new comments that have no text.</summary>
        Public Sub RemoveEmptyComment()
            For Each emptyItem As CommentItem In m_CommentItems.Where(Function(c) c.IsNew AndAlso String.IsNullOrWhiteSpace(c.CommentText)).ToList()
                m_CommentItems.Remove(emptyItem)
            Next
        End Sub

        ''' <summary>The comments panel was hidden: the comment being edited is saved and closed.</summary>
        Public Sub OnHideButtonClicked(sender As Object, e As EventArgs)
            MoveCurrentCommentItemOutOfEditMode()
        End Sub

        Private Sub AddComment()
            MoveCurrentCommentItemOutOfEditMode()
            m_CommentItems.Insert(0, New CommentItem(Me, Nothing, String.Empty, Date.Now) With {.IsInEditMode = True})
        End Sub

        Private Sub EditComment(commentItem As CommentItem)
            If commentItem Is Nothing OrElse commentItem.IsInEditMode Then Return
            MoveCurrentCommentItemOutOfEditMode()
            commentItem.IsInEditMode = True
        End Sub

        Private Sub DeleteComment(commentItem As CommentItem)
            If commentItem Is Nothing OrElse Not m_CommentItems.Remove(commentItem) Then Return
            If Not commentItem.IsNew Then
                commentItem.IsActive = False
                SaveComment(commentItem)
            End If
            RaiseEvent CommentDeleted(commentItem)
        End Sub

        ''' <summary>Saves the comment through the facade; a first save raises CommentAdded.</summary>
        Friend Sub SaveComment(commentItem As CommentItem)
            Dim wasNew As Boolean = commentItem.IsNew
            If wasNew Then commentItem.IsActive = True
            Dim record As New DataRecord With {.Id = commentItem.Id}
            record("OwnerType") = m_OwnerType
            record("OwnerId") = m_OwnerId
            record("CommentText") = commentItem.CommentText
            record("CommentDate") = commentItem.CommentDate.ToString("o", CultureInfo.InvariantCulture)
            record("IsActive") = commentItem.IsActive.ToString()
            Dim saved As DataRecord = m_Facade.Save(EntityName, record)
            commentItem.OnSaved(saved.Id)
            If wasNew Then RaiseEvent CommentAdded(commentItem)
        End Sub
#End Region

    End Class

End Namespace
