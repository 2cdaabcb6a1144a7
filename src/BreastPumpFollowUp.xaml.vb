Imports System.Windows.Controls

''' <summary>
'''   Interaction logic for BreastPumpFollowUp.xaml
''' </summary>
Partial Public Class BreastPumpFollowUp
   Inherits ViewBase
End Class
