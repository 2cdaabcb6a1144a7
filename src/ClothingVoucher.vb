''' <summary>
''' The voucher section of the vendor application form (VendorApplication.xaml). The first commit
''' gives it no fields; it shows the application's data context as it is given.
''' </summary>
Public Class ClothingVoucher
    Inherits UserControl
End Class
