' Declares PeerGroupsView and four partial classes, all empty, so none gains members or behavior
' from this file.
Imports System.Windows.Controls.Primitives
Imports System.Windows
Imports System.Windows.Controls

Public Class PeerGroupsView

End Class

Partial Public Class PeerGroup
End Class

Partial Public Class PeerGroupCriteriaSettings
End Class

Partial Public Class PeerGroupEvaluation
End Class

Partial Public Class PeerGroups
End Class
