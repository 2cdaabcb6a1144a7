Friend Class EBTOverridePaymentDetail

End Class
