Imports System.Windows.Controls

''' <summary>
'''   Interaction logic for BreastfeedingInformationControl.xaml
''' </summary>
Partial Public Class BreastfeedingInformationUserControl
   Inherits UserControl
End Class

Public Class BreastfeedingInformationControl

End Class
