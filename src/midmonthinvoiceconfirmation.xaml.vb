Public Partial Class MidMonthInvoiceConfirmation

End Class
