''' <summary>
''' The voucher section of the vendor application form (VendorApplication.xaml). It has no
''' fields, so the section is empty.
''' </summary>
Public Class ClothingVoucher
    Inherits UserControl
End Class
