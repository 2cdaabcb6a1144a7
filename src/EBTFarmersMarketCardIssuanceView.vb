Public Class EBTFarmersMarketCardIssuanceView

End Class
