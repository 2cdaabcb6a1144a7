''' <summary>
''' View class that inherits everything from ViewBase and adds no members.
''' </summary>
Public Class IssueIdentificationDocument
    Inherits ViewBase
End Class
