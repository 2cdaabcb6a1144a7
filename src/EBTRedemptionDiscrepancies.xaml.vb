Partial Public Class EBTRedemptionDiscrepancies
    Inherits ViewBase
End Class
