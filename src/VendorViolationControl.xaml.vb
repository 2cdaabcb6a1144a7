''' <summary>
''' Interaction logic for VendorViolationControl.xaml
''' </summary>
Public Class VendorViolationPanel

End Class
