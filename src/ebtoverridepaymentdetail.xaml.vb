Public Partial Class EBTOverridePaymentDetailControl

End Class
