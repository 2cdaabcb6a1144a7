Partial Public Class FarmerMarketEBTCardIssuanceView

End Class
