Public Class FarmerMarketEBTCardIssuanceView

End Class
