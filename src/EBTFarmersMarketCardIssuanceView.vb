Partial Public Class EBTFarmersMarketCardIssuanceView

End Class
