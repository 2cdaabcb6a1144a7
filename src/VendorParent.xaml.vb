Partial Public Class VendorParentView
    Inherits ViewBase


End Class
