''' <summary>
''' Other parts must be Partial and keep Public or omit access.
''' </summary>
Public Class VendorCheckItemFinishPopup

End Class
