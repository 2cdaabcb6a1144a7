Imports System.Windows.Controls

''' <summary>
'''   Interaction logic for MCHProductInventory.xaml
''' </summary>
Partial Public Class MchProductInventoryView
   Inherits ViewBase
End Class

Public Class MCHProductInventory

End Class
