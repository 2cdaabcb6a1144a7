Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' One comment of a ThreadedComments list.
    ''' </summary>
    Public Class CommentItem
        Inherits NotifyPropertyChangedBase

#Region "Fields"
        Private ReadOnly m_Owner As ThreadedComments
        Private m_CommentText As String
        Private m_IsInEditMode As Boolean
#End Region

#Region "Constructors"
        ''' <summary>A comment without an id is new: it is not saved yet and not active.</summary>
        Friend Sub New(owner As ThreadedComments, id As String, commentText As String, commentDate As Date)
            m_Owner = owner
            Me.Id = id
            m_CommentText = commentText
            PreviousCommentText = commentText
            Me.CommentDate = commentDate
            IsActive = id IsNot Nothing
        End Sub
#End Region

#Region "Properties"
        ''' <summary>The id of the saved record; Nothing until the first save.</summary>
        Public Property Id As String
        Public Property CommentDate As Date
        ''' <summary>True once saved, until deleted.</summary>
        Public Property IsActive As Boolean
        ''' <summary>The text as last saved.</summary>
        Public Property PreviousCommentText As String

        Public Property CommentText As String
            Get
                Return m_CommentText
            End Get
            Set(value As String)
                m_CommentText = value
                RaisePropertyChanged("CommentText")
            End Set
        End Property

        Public Property IsInEditMode As Boolean
            Get
                Return m_IsInEditMode
            End Get
            Set(value As Boolean)
                m_IsInEditMode = value
                RaisePropertyChanged("IsInEditMode")
            End Set
        End Property

        Public ReadOnly Property IsNew As Boolean
            Get
                Return Id Is Nothing
            End Get
        End Property

        Public ReadOnly Property IsCommentTextSameAsPrevious As Boolean
            Get
                Return String.Equals(If(CommentText, String.Empty), If(PreviousCommentText, String.Empty))
            End Get
        End Property
#End Region

#Region "Methods"
        ''' <summary>Saves the comment's text through its list.</summary>
        Public Sub Save()
            m_Owner.SaveComment(Me)
        End Sub

        Friend Sub OnSaved(savedId As String)
            Id = savedId
            PreviousCommentText = CommentText
        End Sub
#End Region

    End Class

End Namespace
