Public Class VendorCommunicationStatusUpdate

End Class
