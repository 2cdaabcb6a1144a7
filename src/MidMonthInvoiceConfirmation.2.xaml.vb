Public Class MidMonthInvoiceConfirmation

End Class
