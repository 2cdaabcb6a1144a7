Imports System.Windows.Controls

''' <summary>
'''   Interaction logic for CreateAndMaintainManufacturer.xaml
''' </summary>
Partial Public Class CreateAndMaintainManufacturerView
   Inherits ViewBase
End Class
