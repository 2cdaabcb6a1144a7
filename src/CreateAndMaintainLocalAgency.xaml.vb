''' <summary>
''' Interaction logic for CreateAndMaintainLocalAgency.xaml
''' </summary>
Partial Public Class CreateAndMaintainLocalAgencyView

End Class
