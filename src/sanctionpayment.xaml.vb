''' <summary>
''' Interaction logic for SanctionPayment.xaml
''' </summary>
Partial Public Class SanctionPayment
    Inherits ViewBase

End Class
