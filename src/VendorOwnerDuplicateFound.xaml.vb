Partial Public Class VendorOwnerDuplicateFound
    Inherits System.Windows.Controls.UserControl


End Class
