''' <summary>
''' x:Name generates fields here for cboStoreType, cboOwnershipType and PhysicalAddress.
''' </summary>
Public Class VendorApplicationView

End Class
