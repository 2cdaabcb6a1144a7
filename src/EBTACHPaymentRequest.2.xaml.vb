Friend Class EBTACHPaymentRequest

End Class
