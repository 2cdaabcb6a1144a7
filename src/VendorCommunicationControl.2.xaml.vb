Friend Class VendorCommunicationControl

End Class
