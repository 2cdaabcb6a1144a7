' Declares SendAuthorizationPacketPopup as a ViewBase subclass that adds no members of its own.
Imports Tormevo.Clinic.Models

Public Class SendAuthorizationPacketPopup : Inherits ViewBase

End Class
