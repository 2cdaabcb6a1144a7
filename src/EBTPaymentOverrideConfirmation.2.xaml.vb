Friend Class EBTPaymentOverrideConfirmation

End Class
