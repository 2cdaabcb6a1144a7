''' <summary>
''' Declares an empty class, so it adds no members or behavior of its own.
''' </summary>
Public Class VendorApplicationAuthorizationPopup

End Class
