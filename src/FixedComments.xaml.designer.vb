Partial Public Class FixedComments

    '''<summary>
    '''CommentsTitleLabel name field.
    '''</summary>
    Friend WithEvents CommentsTitleLabel As Global.System.Windows.Controls.Label

    '''<summary>
    '''CommentsRichTextBox name field.
    '''</summary>
    Friend WithEvents CommentsRichTextBox As Global.System.Windows.Controls.RichTextBox
End Class
