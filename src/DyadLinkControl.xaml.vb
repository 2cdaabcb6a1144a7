''' <summary>
''' Declares the control class with no members of its own, so it adds no code-behind logic.
''' </summary>
Public Class DyadLinkControl

End Class
