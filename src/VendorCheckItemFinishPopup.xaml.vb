''' <summary>
''' Declares VendorCheckItemFinishPopup as a ViewBase subclass that adds no members of its own.
''' </summary>
Public Class VendorCheckItemFinishPopup : Inherits ViewBase

End Class
