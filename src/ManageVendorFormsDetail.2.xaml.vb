Public Class ManageVendorFormsDetail

End Class
