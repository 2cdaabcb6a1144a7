' Declares a ViewBase-derived view and a separate plain class, both without members.
Imports System.Windows.Controls
Imports System.Windows

Partial Public Class VendorOwnerView
    Inherits ViewBase
End Class

Public Class VendorOwner

End Class
