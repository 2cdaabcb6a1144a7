Public Partial Class SanctionPaymentAdjustment

End Class
