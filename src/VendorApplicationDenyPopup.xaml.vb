''' <summary>
''' The XAML root is ViewBase, so this class derives from ViewBase.
''' </summary>
Public Class VendorApplicationDenyPopup

End Class
