Friend Class SearchEBTTransactionsByVendor

End Class
