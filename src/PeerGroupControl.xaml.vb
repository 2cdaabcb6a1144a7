' Declares PeerGroupControlView with no members, so this file adds no behavior.
Imports System.ServiceModel

Public Class PeerGroupControlView

End Class
