''' <summary>
''' Declares the Scanner class with no members of its own.
''' </summary>
Public Class Scanner

End Class
