Public Class SanctionPaymentAdjustment

End Class
