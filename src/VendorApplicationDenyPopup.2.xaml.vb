''' <summary>
''' Only one declaration of this class may omit Partial.
''' </summary>
Public Class VendorApplicationDenyPopup

End Class
