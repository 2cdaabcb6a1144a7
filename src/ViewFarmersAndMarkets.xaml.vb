''' <summary>
''' Interaction logic for ViewFarmersAndMarkets.xaml
''' </summary>
Partial Public Class ViewFarmersAndMarketsView

End Class
