''' <summary>
''' Declares the LanguageSelector class, which has no members of its own.
''' </summary>
Public Class LanguageSelector

End Class
