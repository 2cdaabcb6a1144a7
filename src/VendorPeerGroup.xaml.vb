Imports System.Windows
Imports Tormevo.Framework

Partial Public Class PeerGroupAssignment
End Class
