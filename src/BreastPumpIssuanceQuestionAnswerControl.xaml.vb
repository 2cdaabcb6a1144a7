Imports System.Windows.Controls

''' <summary>
'''   Interaction logic for BreastPumpIssuanceQuestionAnswerControl.xaml
''' </summary>
Partial Public Class BreastPumpIssuanceQuestionAnswerControl
   Inherits UserControl
End Class
