''' <summary>
''' Declares VendorCMP as a subclass of ViewBase without adding any members.
''' </summary>
Public Class VendorCMP
    Inherits ViewBase

End Class
