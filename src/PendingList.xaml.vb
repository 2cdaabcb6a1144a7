''' <summary>
''' Declares the pending list view, adding no members to what ViewBase provides.
''' </summary>
Public Class PendingList
    Inherits ViewBase

End Class
