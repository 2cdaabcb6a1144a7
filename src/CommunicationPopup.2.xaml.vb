Public Class CommunicationPopup

End Class
