' Declares PeerGroupEvaluationView with no members, so this file adds no behavior.
Imports System.ServiceModel

Public Class PeerGroupEvaluationView

End Class
