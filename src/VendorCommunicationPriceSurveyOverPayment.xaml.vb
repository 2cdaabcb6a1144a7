''' <summary>
''' Interaction logic for VendorCommunicationPriceSurveyOverPayment.xaml
''' </summary>
Partial Public Class VendorCommunicationPriceSurveyOverPaymentView
  Inherits ViewBase
End Class
