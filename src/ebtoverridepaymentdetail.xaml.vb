Public Partial Class EBTOverridePaymentDetailControl

End Class

''' <summary>
''' Friend access keeps this type internal, while the partial control stays public.
''' </summary>
Friend Class EBTOverridePaymentDetail

End Class
