Public Class SanctionPayment

End Class
