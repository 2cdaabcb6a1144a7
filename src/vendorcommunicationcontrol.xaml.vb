''' <summary>
''' Interaction logic for VendorCommunicationControl.xaml
''' </summary>
Public Partial Class VendorCommunicationControl

End Class
