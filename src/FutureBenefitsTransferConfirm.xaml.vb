Imports System.Windows.Controls

''' <summary>
'''   Interaction logic for FutureBenefitsTransferConfirm.xaml
''' </summary>
Partial Public Class FutureBenefitsTransferConfirm
   Inherits UserControl
End Class
