Partial Public Class PeerGroupAssignmentView

End Class
