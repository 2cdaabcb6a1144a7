''' <summary>
''' The resources load the Vendor, ItemKind and SearchStoreNumber lists.
''' </summary>
Public Class VendorSearch
    Inherits ViewBase
End Class
