Partial Public Class EBTFarmersMarketDeactivationView

End Class
