Partial Public Class PeerGroup
End Class

Partial Public Class PeerGroupCriteriaSettings
End Class

Partial Public Class PeerGroupEvaluation
End Class

Partial Public Class PeerGroups
End Class
