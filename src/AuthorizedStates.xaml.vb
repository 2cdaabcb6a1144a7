''' <summary>
''' Declares the AuthorizedStates class without adding any fields, properties or methods.
''' </summary>
Public Class AuthorizedStates

End Class
