Partial Public Class IssueNewIDCardControl

End Class
