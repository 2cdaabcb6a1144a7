Public Class EBTOverridePaymentReview

End Class
