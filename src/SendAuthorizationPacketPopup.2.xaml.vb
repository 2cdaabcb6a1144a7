''' <summary>
''' Declared in the root namespace; keep this name unique there.
''' </summary>
Public Class SendAuthorizationPacketPopup


End Class
