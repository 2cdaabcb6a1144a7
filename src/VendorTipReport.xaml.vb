Partial Class VendorTipReport
End Class
