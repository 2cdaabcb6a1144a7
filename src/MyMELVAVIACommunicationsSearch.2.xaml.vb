Public Class MyMELVAVIACommunicationsSearch

End Class
