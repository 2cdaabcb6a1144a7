Imports System.Windows.Controls
Imports System.Windows

Partial Public Class VendorOwnerDuplicateFound
    Inherits System.Windows.Controls.UserControl


End Class
