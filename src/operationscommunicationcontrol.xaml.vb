''' <summary>
''' Interaction logic for OperationsCommunicationControl.xaml
''' </summary>
Public Partial Class OperationsCommunicationControl

End Class
