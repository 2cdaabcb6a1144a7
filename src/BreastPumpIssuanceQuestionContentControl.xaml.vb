Imports System.Windows.Controls

''' <summary>
'''   Interaction logic for BreastPumpIssuanceQuestionContentControl.xaml
''' </summary>
Partial Public Class BreastPumpIssuanceQuestionContentControl
   Inherits UserControl
End Class
