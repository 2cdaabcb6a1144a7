''' <summary>
''' Declares the SignatureView class with no members of its own.
''' </summary>
Public Class SignatureView

End Class
