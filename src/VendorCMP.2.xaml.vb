Public Partial Class VendorCMP
    Inherits System.Windows.Controls.ViewBase

End Class
