''' <summary>
''' Declares a public class that adds no fields, methods or handlers.
''' </summary>
Public Class TelehealthPortalNewMessagePopup


End Class
