Public Class FutureBenefitsTransferConfirm

End Class
