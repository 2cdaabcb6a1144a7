' Declares PeerGroupCriteriaSettingsView with no members, so this file adds no behavior.
Imports System.ServiceModel

Public Class PeerGroupCriteriaSettingsView

End Class
