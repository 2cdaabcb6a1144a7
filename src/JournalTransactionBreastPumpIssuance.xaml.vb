''' <summary>
'''   Interaction logic for JournalTransactionBreastPumpIssuance.xaml
''' </summary>
Partial Public Class JournalTransactionBreastPumpIssuance
   Inherits ViewBase
End Class
