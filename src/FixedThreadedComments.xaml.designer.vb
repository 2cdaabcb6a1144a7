Partial Public Class FixedThreadedComments
    
    '''<summary>
    '''CommentItemsControl name field.
    '''</summary>
    Friend WithEvents CommentItemsControl As Global.System.Windows.Controls.ItemsControl
End Class
