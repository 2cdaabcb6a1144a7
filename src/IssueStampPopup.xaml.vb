Partial Public Class IssueStampPopup
    Inherits ViewBase
End Class
