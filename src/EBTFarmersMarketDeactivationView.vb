Public Class EBTFarmersMarketDeactivationView

End Class
